' Builds a columnar listing of delivery quantities in a ListView for vouchers of type 11 dated
' between ReportFilters items 6 and 7. Item and MC scope filters narrow which vouchers are read.
' Column headers are built first from the item group's parameter configuration. Then each voucher,
' each of its items and each distinct para1 can produce one row: fixed text columns, one quantity
' per parameter-3 value and a row total. Every quantity written is also added into
' Throw_Total_Footer at the same column index. The ByRef ReportReload flag carries state between
' calls: once a report has loaded, a call with the refresh box checked only sets the abort flags
' and hides the progress bar.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item scope (ALL, GROUP, ONE, SELECTED,
    ''' CATEGORY), 1 the item group name, 2 the item or category name, 3 the MC scope, 4 the MC
    ''' group name, 5 the MC name, and 6 and 7 the from and to dates. Throw_Total_Footer is indexed
    ''' by the same numbers as the ListView columns.
    ''' </summary>
    Public Sub GDeliverynote_Pending(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim g As New ReportServices, h As New FigureFormat, i As New ReportSteps, f As New SqlDates
        ' This branch runs only when the refresh box is checked and an earlier call has already
        ' set ReportReload. It builds nothing and only sets the same flags that the end of the
        ' method sets after a full build.
        If RefreshReport.Checked And ReportReload = True Then
            i.bkj.tmpentercnt = True
            i.bkj.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting the ByRef flag here means a later call with the refresh box checked takes
            ' the abort branch above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Delivery Note Columner"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            i.ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim VchtypeFilter As String

            If g.bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                VchtypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                VchtypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            Dim ItemGrpcode As Long

            ' -1 is the item group code used when no single group applies. ONE looks up the item
            ' by name (type 6) and takes its parent group. GROUP looks up the group name (type 5).
            ' Any other scope keeps or is reset to -1.
            ItemGrpcode = -1
            If ReportFilters.Item(0) = "ONE" Then
                ItemGrpcode = g.as.MasterCode2ParGrpCode(g.as.MasterName2Code(ReportFilters.Item(2), 6))
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ItemGrpcode = g.as.MasterName2Code(ReportFilters.Item(1), 5)
            End If
            If ReportFilters.Item(0) = "ALL" Or ReportFilters.Item(0) = "SELECTED" Or ReportFilters.Item(0) = "CATEGORY" Then ItemGrpcode = -1

            Dim Itemconfig As MasterConfig.udtMasterItemGrp
            Itemconfig = g.av.LoadItemGrpMaster(ItemGrpcode)

            ' A group whose ParameterConfigType is 0 has no parameter setup of its own, so the
            ' parameter configuration is loaded for code -1 instead.
            If Itemconfig.ParameterConfigType = 0 Then ItemGrpcode = -1

            ' i.bkl supplies SrNo, which picks the column layout, the captions ParaCaption1 to
            ' ParaCaption5, and Predefine1, which picks the source of the parameter-3 values.
            i.bkl = g.ar.LoadConfigParameter(ItemGrpcode)


            ' These five headers line up with the row buffer slots 0 to 4: date, party, reference
            ' number, item name and the name behind Vchitemref v4. For SrNo 3, slots 5 and 6 then
            ' hold the para1 and para2 names under the ParaCaption1 and ParaCaption2 headers.
            MastList.Columns.Add("Date", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("W/O No", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("style", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Process", 100, HorizontalAlignment.Left)

            Dim RS As New ADODB.Recordset
            Dim ParameterCnt As Long = 0
            Dim Qua As String = ""
            Dim SQ As String
            Dim qutable As String

            ' Each layout adds left-aligned caption columns for the parameters shown as text. It
            ' then adds one right-aligned column for every distinct value of the remaining
            ' parameter and counts those columns in ParameterCnt, which sizes the row buffer
            ' later.
            If i.bkl.SrNo = 1 Then
                Qua = ""
                SQ = "select distinct para1 from itemparameterdetails"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption1 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 2 Then
                Qua = ",para2"
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                SQ = "select distinct para1 from itemparameterdetails  order by para1"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption1 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 2 Then
                Qua = ",para1"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                SQ = "select distinct para2 from itemparameterdetails  order by para2"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption2 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 3 Then
                Qua = ",para2,para3"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                ' With Predefine1 = 1 the parameter-3 values are the predefined names for this
                ' item group in alias order. Otherwise they are every distinct para3 in
                ' itemparameterdetails. Both row passes below run the same query in the same
                ' order, so each quantity lands under its own header.
                If i.bkl.Predefine1 = 1 Then
                    SQ = "select name as para3 from predefineparameter where ItemGrpCode =" & ItemGrpcode & " and parametersrno=3 order by alias"
                Else
                    SQ = "select distinct para3 as para3 from itemparameterdetails order by para3 "
                End If
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ' A value whose name lookup comes back empty gets no column. The two row
                    ' passes apply the same test, so skipped values never take a slot and later
                    ' quantities do not shift.
                    If Len(g.as.MasterParameterCode2Name(RS.Fields("para3").Value)) <> 0 Then
                        ParameterCnt = ParameterCnt + 1
                        MastList.Columns.Add(i.bkl.ParaCaption3 & "(" & RS.Fields("para3").Value & ")", 100, HorizontalAlignment.Right)
                    End If
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 3 Then
            ElseIf i.bkl.SrNo = 4 Then
                Qua = ",para2,para3,para4"
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                SQ = "select distinct para1 from itemparameterdetails order by para1"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption1 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 4 Then
                Qua = ",para1,para3,para4"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                SQ = "select distinct para2 from itemparameterdetails order by para2"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption2 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 4 Then
                Qua = ",para1,para2,para4"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                SQ = "select distinct para3 from itemparameterdetails order by para3"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption3 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para3").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 4 Then
                Qua = ",para1,para2,para3"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                SQ = "select distinct para4 from itemparameterdetails order by para4"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption4 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para4").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 5 Then
                Qua = ",para2,para3,para4,para5"
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption5, 100, HorizontalAlignment.Left)
                SQ = "select distinct para1 from itemparameterdetails order by para1"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption1 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para1").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 5 Then
                Qua = ",para1,para3,para4,para5"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption5, 100, HorizontalAlignment.Left)
                SQ = "select distinct para2 from itemparameterdetails order by para2"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption2 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para2").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 5 Then
                Qua = ",para1,para2,para4,para5"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption5, 100, HorizontalAlignment.Left)
                SQ = "select distinct para3 from itemparameterdetails order by para3"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption3 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para3").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 5 Then
                Qua = ",para1,para2,para3,para5"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption5, 100, HorizontalAlignment.Left)
                SQ = "select distinct para4 from itemparameterdetails order by para4"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption4 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para4").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            ElseIf i.bkl.SrNo = 5 Then
                Qua = ",para1,para2,para3,para4"
                MastList.Columns.Add(i.bkl.ParaCaption1, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption2, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption3, 100, HorizontalAlignment.Left)
                MastList.Columns.Add(i.bkl.ParaCaption4, 100, HorizontalAlignment.Left)
                SQ = "select distinct para5 from itemparameterdetails order by para5"
                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                While (RS.EOF = False)
                    ParameterCnt = ParameterCnt + 1
                    MastList.Columns.Add(i.bkl.ParaCaption5 & "(" & g.as.MasterParameterCode2Name(RS.Fields("para5").Value) & ")", 100, HorizontalAlignment.Right)
                    RS.MoveNext()
                End While
            End If

            ' The total column always comes last, after all the parameter value columns, matching
            ' the slot the row total is written to.
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
            Dim SNO As Long
            ' The buffer's upper bound is ParameterCnt + 10. For example, with 4 parameter-3
            ' columns under SrNo 3 there are 5 + 2 + 4 + 1 = 12 columns. The bound is then 14,
            ' giving 15 slots. That covers both the clearing loop (indexes 0 to 12) and a row,
            ' which uses slots 0 to 11.
            SNO = ParameterCnt + 10
            Dim Tmp_AbstractInformation() As String
            ReDim Tmp_AbstractInformation(SNO)
            Dim J As Long

            ' When the company date type matches i.bkx, the header date is rendered through i.as.
            ' Otherwise it is parsed with CDate and shown as dd-MM-yyyy. Only the from date
            ' appears in the header.
            If i.bkj.Comp_CompanyDateType = i.bkx Then
                Lbl_Header2.Text = "Report Date As On : " & i.as(ReportFilters.Item(6))
            Else
                Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If

            ' Any scope other than ALL or GROUP (ONE, SELECTED, CATEGORY) shows ReportFilters item
            ' 2 as the item name.
            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
            Else
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
            End If

            If ReportFilters.Item(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters.Item(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(5)
            End If


            Dim DPara As String
            Dim DCondi As String


            If ReportFilters.Item(3) <> "ALL" Then
                DPara = ",mastercode1"
                DCondi = " and ip.mastercode1=itemparameterdetails.mastercode1"
            Else
                DPara = ""
                DCondi = ""
            End If
            Dim mrs As New ADODB.Recordset, rs3 As New ADODB.Recordset
            Dim Cs As String
            Dim ItemQuery As String
            Dim MCcond As String
            ' The voucher query keeps tran1 rows whose vchcode appears in ItemParameterDetails
            ' rows of vchtype 11 within the date range. The item and MC conditions appended below
            ' go inside this subquery, which is closed at the end.
            Cs = "select * from tran1 where vchcode in (select distinct vchcode from ItemParameterDetails where vchtype in (11) " & _
                 "  and dated >= " & f.b(ReportFilters.Item(6), 0, False) & "  and dated <= " & f.b(ReportFilters.Item(7), 0, False) & "  "
            If ReportFilters.Item(0) = "ALL" Then
                Cs = Cs & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' For a group scope the item's parentgrp must be in the list built by i.bk,
                ' followed by -1 inside the same IN clause.
                Cs = Cs & " and  itemcode in (select code from master1 where parentgrp in (" & i.bk(ReportFilters.Item(1)) & "-1))"
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Cs = Cs & " and itemcode = " & g.as.MasterName2Code(ReportFilters.Item(2), 6) & ""
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                ' SELECTED uses the stored list text i.bkj.TempSelectedItem as it stands inside
                ' the IN clause, so that text must already be a valid comma-separated code list.
                Cs = Cs & " and itemcode in ( " & i.bkj.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Cs = Cs & " and itemcode in(select mastercode from mastercategory where catecode in (" & g.as.MasterName2Code(ReportFilters.Item(2), 121) & "))"
            End If
            ' MCcond repeats each MC filter using the McCode column for the Vchitemref quantity
            ' queries, while Cs filters on mastercode1. An empty MCcond picks the query variants
            ' without the MC condition.
            If ReportFilters.Item(3) = "ALL" Then
                Cs = Cs & ""
                MCcond = ""
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                Cs = Cs & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & i.bc(ReportFilters.Item(4)) & "-1))"
                MCcond = " and McCode in (select code from master1 where mastertype=11 and parentgrp in (" & i.bc(ReportFilters.Item(4)) & "-1))"
            ElseIf ReportFilters.Item(3) = "ONE" Then
                Cs = Cs & " and mastercode1 = " & g.as.MasterName2Code(ReportFilters.Item(5), 11) & ""
                MCcond = " and McCode = " & g.as.MasterName2Code(ReportFilters.Item(5), 11) & ""
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                Cs = Cs & " and  mastercode1 in (" & i.bkj.TempSelectedMC & ")"
                MCcond = "and  McCode in (" & i.bkj.TempSelectedMC & ")"
            End If
            ' This closes the subquery opened in the first part of Cs, so it must stay the last
            ' piece appended. Vouchers come back ordered by vchno and then by date.
            Cs = Cs & " ) order by vchno,dated"

            Dim j2 As Integer
            j2 = 0
            Dim rsTran As New ADODB.Recordset, rs1 As New ADODB.Recordset, rs5 As New ADODB.Recordset
            Dim rs2 As New ADODB.Recordset, rs6 As New ADODB.Recordset, rs4 As New ADODB.Recordset
            rsTran = g.bq.RunSqlQueryReturn(Cs, 1)
            Dim vchcode As Long
            vchcode = -1
            Dim abcd As Double
            abcd = 0
            ' i.bki counts processed vouchers for the progress bar, starting at 1 so the first
            ' voucher already shows progress.
            i.bki = 1
            Dim total As Double, total1 As Double, Grptotal As Double
            total = 0
            total1 = 0
            Dim flg_shown As Boolean
            flg_shown = False
            While rsTran.EOF = False
                ' Checked once per voucher, so a voucher already started is finished before the
                ' loop stops.
                If i.bkj.reportAbort Then Exit While
                ' The value is the fraction of vouchers reached, times 100. For example, the 3rd
                ' of 12 vouchers gives 3 / 12 * 100 = 25, and the last voucher gives exactly 100.
                PrgressBar.Value = (i.bki / (rsTran.RecordCount)) * 100
                i.bki = i.bki + 1

                ' Every item on the voucher is taken in name order. Each item can yield several
                ' rows, one per distinct para1 found in Vchitemref for that voucher and item.
                ItemQuery = "select * from master1 where code in (select distinct itemcode from ItemParameterDetails where vchcode  = " & rsTran.Fields("vchcode").Value & ") order by name  "
                rs1 = g.bq.RunSqlQueryReturn(ItemQuery, 1)
                While rs1.EOF = False

                    ' The row buffer is blanked once per item. For each para1 row, J restarts at 0
                    ' and the slots are written again from the left.
                    For ColNo As Integer = 0 To MastList.Columns.Count
                        Tmp_AbstractInformation(ColNo) = ""
                    Next ColNo
                    flg_shown = False
                    J = 0
                    Dim RefNosrno As Object
                    RefNosrno = "select distinct para1 from Vchitemref where vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " "
                    rs2 = g.bq.RunSqlQueryReturn(RefNosrno, 1)
                    While rs2.EOF = False
                        Dim RefNo As String
                        Dim Oseriesname As String
                        Dim Oseriescode As Long
                        Oseriesname = ""
                        Oseriescode = 0
                        ' This reads the Vchitemref row of the same voucher with the highest
                        ' itemsrno. Oseriescode takes that row's vchcode and Oseriesname its v4
                        ' value. When no row is found, Oseriescode stays 0 and no row is output
                        ' for this para1.
                        RefNo = "select Top 1 * from Vchitemref where vchcode = " & rsTran.Fields("vchcode").Value & "   order by  itemsrno desc "
                        rs3 = g.bq.RunSqlQueryReturn(RefNo, 1)
                        If rs3.RecordCount <> 0 Then
                            Oseriescode = Trim(rs3.Fields("vchcode").Value)
                            Oseriesname = rs3.Fields("v4").Value
                        Else
                        End If


                        ' This first pass only sums the quantities to decide whether the row is
                        ' worth showing. The cells and footer totals are filled by the second pass
                        ' further down, which starts again from zero.
                        total = 0
                        total1 = 0
                        Grptotal = 0
                        ' Only the SrNo 3 layout sums quantities in either pass. With any other
                        ' SrNo, Grptotal stays 0 and every row is skipped.
                        If i.bkl.SrNo = 1 Then
                        ElseIf i.bkl.SrNo = 3 Then
                            If i.bkl.Predefine1 = 1 Then
                                SQ = "select name as para3 from predefineparameter where ItemGrpCode =" & ItemGrpcode & " and parametersrno=3 order by alias"
                            Else
                                SQ = "select distinct para3 as para3 from itemparameterdetails order by para3 "
                            End If
                            RS = g.bq.RunSqlQueryReturn(SQ, 1)
                            While RS.EOF = False
                                abcd = 0
                                ' This applies the same empty-name test as the header loop, so
                                ' both passes visit exactly the parameter-3 values that have
                                ' columns.
                                If Len(g.as.MasterParameterCode2Name(RS.Fields("para3").Value)) <> 0 Then
                                    If Len(MCcond) = 0 Then
                                        ' The sum covers Vchitemref rows with V6 = 2 for this
                                        ' voucher, item and para1. The para3 value matched is
                                        ' "@#@#@#" followed by the code that MasterParaName2Code
                                        ' returns for this value and item group. Text values go
                                        ' through QuoteSqlText before being placed in quotes.
                                        qutable = "select sum(mainqty) a1 from Vchitemref where  vchcode  = " & rsTran.Fields("vchcode").Value & " and V6 = 2 and itemcode = " & rs1.Fields("code").Value & " and para3 = '" & "@#@#@#" & QuoteSqlText(g.as.MasterParaName2Code(RS.Fields("para3").Value, 3, , ItemGrpcode)) & "' and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "'  and vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " and para3 = '" & "@#@#@#" & QuoteSqlText(g.as.MasterParaName2Code(RS.Fields("para3").Value, 3, , ItemGrpcode)) & "' and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "'   "
                                    Else
                                        qutable = "select sum(mainqty) a1 from Vchitemref where  vchcode = " & rsTran.Fields("vchcode").Value & " and V6 = 2 and itemcode = " & rs1.Fields("code").Value & " and para3 = '" & "@#@#@#" & QuoteSqlText(g.as.MasterParaName2Code(RS.Fields("para3").Value, 3, , ItemGrpcode)) & "' and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "'  and vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " and para3 = '" & "@#@#@#" & QuoteSqlText(g.as.MasterParaName2Code(RS.Fields("para3").Value, 3, , ItemGrpcode)) & "' and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "'    " & MCcond & "  "
                                    End If
                                    mrs = g.bq.RunSqlQueryReturn(qutable, 1)
                                    ' With no matching rows the SQL sum is NULL, so abcd keeps the
                                    ' 0 set at the top of the loop.
                                    If IsDBNull(mrs.Fields("a1").Value) = False Then abcd = mrs.Fields("a1").Value
                                    Grptotal = Grptotal + abcd
                                End If
                                RS.MoveNext()
                            End While
                        End If
                        ' A para1 with no quantity in any column produces no row and adds nothing
                        ' to the footer totals.
                        If Grptotal = 0 Then GoTo SkipStart
                        If Oseriescode <> 0 Then
                            If i.bkj.Comp_CompanyDateType = i.bkx Then
                                Tmp_AbstractInformation(J) = i.as(rsTran.Fields("dated").Value)
                            Else
                                Tmp_AbstractInformation(J) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            J = J + 1
                            ' The party column shows the name for tran1's V1 code.
                            Tmp_AbstractInformation(J) = g.as.MasterCode2Name(rsTran.Fields("V1").Value)
                            J = J + 1

                            Dim LastRefNo As Object
                            ' The reference number comes from the referenced voucher's row with
                            ' itemsrno 1, then from its row with srno 1, and is blank if neither
                            ' exists. Every path advances J exactly once, so later columns stay
                            ' aligned.
                            LastRefNo = "select Top 1 * from Vchitemref where vchcode = " & Oseriescode & " and  Itemsrno = 1 order by  itemsrno desc"
                            rs5 = g.bq.RunSqlQueryReturn(LastRefNo, 1)
                            If rs5.RecordCount <> 0 Then
                                Tmp_AbstractInformation(J) = Trim(rs5.Fields("refno").Value)
                                J = J + 1
                            Else
                                RefNo = "select Top 1 * from Vchitemref where vchcode = " & Oseriescode & " and  srno = 1 order by  itemsrno desc"
                                rs3 = g.bq.RunSqlQueryReturn(RefNo, 1)
                                If rs3.RecordCount <> 0 Then
                                    Tmp_AbstractInformation(J) = Trim(rs3.Fields("refno").Value)
                                    J = J + 1
                                Else
                                    Tmp_AbstractInformation(J) = ""
                                    J = J + 1
                                End If
                            End If

                            Tmp_AbstractInformation(J) = rs1.Fields("Name").Value
                            J = J + 1
                            ' An empty v4 value gives a blank cell instead of a name lookup.
                            If Len(Oseriesname) > 0 Then
                                Tmp_AbstractInformation(J) = g.as.MasterCode2Name(Oseriesname)
                            Else
                                Tmp_AbstractInformation(J) = ""
                            End If
                            J = J + 1
                            Tmp_AbstractInformation(J) = g.as.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            J = J + 1

                            ' Only the first distinct para2 for this voucher, item and para1 is
                            ' shown. With an MC filter, McCode is renamed to mastercode1 because
                            ' itemparameterdetails uses that column.
                            If Len(MCcond) = 0 Then
                                RefNosrno = "select distinct para2 from itemparameterdetails where vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "' "
                            Else
                                RefNosrno = "select distinct para2 from itemparameterdetails where vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "' " & " " & Replace(MCcond, "McCode", "mastercode1") & " "
                            End If
                            rs4 = g.bq.RunSqlQueryReturn(RefNosrno, 1)
                            ' An empty result still takes one slot, so the quantity columns start
                            ' at the same index on every row.
                            If rs4.RecordCount <> 0 Then
                                Tmp_AbstractInformation(J) = g.as.MasterParameterCode2Name(rs4.Fields("para2").Value)
                                J = J + 1
                            Else
                                Tmp_AbstractInformation(J) = ""
                                J = J + 1
                            End If

                            ' The second pass repeats the first pass's query and tests and writes
                            ' each quantity into its own slot and its footer total.
                            total = 0
                            total1 = 0
                            Grptotal = 0
                            If i.bkl.SrNo = 1 Then

                            ElseIf i.bkl.SrNo = 3 Then
                                If i.bkl.Predefine1 = 1 Then
                                    SQ = "select name as para3 from predefineparameter where ItemGrpCode =" & ItemGrpcode & " and parametersrno=3 order by alias"
                                Else
                                    SQ = "select distinct para3 as para3 from itemparameterdetails order by para3 "
                                End If
                                RS = g.bq.RunSqlQueryReturn(SQ, 1)
                                While RS.EOF = False
                                    abcd = 0
                                    If Len(g.as.MasterParameterCode2Name(RS.Fields("para3").Value)) <> 0 Then
                                        If Len(MCcond) = 0 Then
                                            qutable = "select sum(mainqty) a1 from Vchitemref where vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " and  V6 = 2 and para3 = '" & "@#@#@#" & QuoteSqlText(g.as.MasterParaName2Code(RS.Fields("para3").Value, 3, , ItemGrpcode)) & "' and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "'  "
                                        Else
                                            qutable = "select sum(mainqty) a1 from Vchitemref where  vchcode  = " & rsTran.Fields("vchcode").Value & " and itemcode = " & rs1.Fields("code").Value & " and  V6 = 2 and para3 = '" & "@#@#@#" & QuoteSqlText(g.as.MasterParaName2Code(RS.Fields("para3").Value, 3, , ItemGrpcode)) & "' and Para1 = '" & QuoteSqlText(rs2.Fields("para1").Value) & "' " & MCcond & "  "
                                        End If
                                        mrs = g.bq.RunSqlQueryReturn(qutable, 1)
                                        If IsDBNull(mrs.Fields("a1").Value) = False Then abcd = mrs.Fields("a1").Value
                                        ' Negative sums are shown as positive. For example, a sum
                                        ' of -12.5 becomes 12.5 in the cell, in the footer total
                                        ' and in the row total.
                                        If abcd < 0 Then
                                            abcd = abcd * -1
                                        End If
                                        Tmp_AbstractInformation(J) = abcd
                                        ' A blank footer slot is set to 0 before adding. With
                                        ' Option Strict Off, a numeric string such as "10" plus
                                        ' 2.5 adds as numbers to 12.5 before being passed to h.g.
                                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                                        Throw_Total_Footer(J) = h.g(Throw_Total_Footer(J) + abcd, 2)
                                        Grptotal = Grptotal + abcd
                                        J = J + 1
                                    End If
                                    RS.MoveNext()
                                End While
                            End If
                            ' The row total goes in the slot after the last parameter-3 quantity,
                            ' which is the Total Qty. column. It is added to the footer at the
                            ' same index.
                            Tmp_AbstractInformation(J) = Grptotal
                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = h.g(Throw_Total_Footer(J) + Grptotal, 2)
                            Grptotal = 0
                            J = 0
                            Dim Report As New ListViewItem(Tmp_AbstractInformation)
                            ' The Tag holds vchcode, vchtype and SeriesCode, each followed by a
                            ' semicolon, so a reader splitting on ';' gets an empty last part.
                            Report.Tag = rsTran.Fields("Vchcode").Value & ";" & rsTran.Fields("vchtype").Value & ";" & rsTran.Fields("SeriesCode").Value & ";"
                            MastList.Items.Add(Report)


                        End If
' Skipped rows jump here, so the only step they share with shown rows is moving to the next para1.
SkipStart:
                        rs2.MoveNext()
                    End While
                    rs1.MoveNext()
                End While
                rsTran.MoveNext()
            End While
        End If
        ' After a full build or an abort, the same two flags are set and the progress bar is
        ' hidden. DoEvents lets the form repaint before control returns.
        i.bkj.tmpentercnt = True
        i.bkj.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
