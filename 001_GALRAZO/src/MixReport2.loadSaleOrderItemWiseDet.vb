' Builds a ListView report for one reference, chosen by the refcode, refno and rectype in the
' filter list. Its method=1 rows from vchitemref fill the "Ord. Qty" columns, and its method=2
' rows fill "Adj. Qty" with a running "Pending Qty". The method sets the heading and voucher type,
' rebuilds the columns and header labels, builds one UNION ALL query whose two halves return
' matching columns, then walks the recordset row by row. Column order must match the colno order
' in the loop, because Throw_Total_Footer is indexed by column for the footer totals.
' AppGlobals.reportAbort and ReportReload, shared with the caller, decide whether a rebuild runs
' and when it stops.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 refno, 2 item name, 3 and 4 the from and
    ''' to dates, 5 "Due" or another date basis, 6 unit mode ("ALL", "Main", "Alternate" or "Sub"),
    ''' 7 "Y" for price and amount columns, 8 refcode, 9 rectype, 10 MC name, 11 bin name, 12 to 16
    ''' the five para filters. The header and footer labels are passed ByRef so the method can set
    ''' their text, and Throw_Total_Footer receives one running total per column index.
    ''' </summary>
    Public Sub loadSaleOrderItemWiseDet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType wherever a date is shown: when they match,
        ' dates go through getDateString, otherwise they are formatted as dd-MM-yyyy.
        Const ADCompDate_AD As String = CompanyDateTypeAD
        Dim tmp_enter_cnt As Integer
        Dim PIID, PartyCode As Long
        Dim mast_list As ListViewItem
        Dim prmfilter As String
        Dim prm As Long
        Dim vchcode1 As Long
        ' Holds the item group master of the filtered item's parent group; only its
        ' ParameterConfigType is read, to choose which group code the para name lookups receive.
        Dim temp As MasterConfig.udtMasterItemGrp
        Dim prno As Integer
        Dim sql_fld As String
        Dim colno As Integer
        ' The sixteen variables below form four sets of running state for the pending balance: a
        ' total, a first-row flag, a scratch sum and the seed read from the tl column. The
        ' unsuffixed set serves the single-unit modes, and the Mn, An and Sn sets serve the main,
        ' alternate and sub quantities in "ALL" mode. They are zeroed once before the loop and
        ' never reset per row, so the balance carries across every method=2 row of the result.
        Dim TOTQty As Double
        Dim chk As Double
        Dim ReplaceStr As Double
        Dim NQty As Double
        Dim TOTMnQty As Double
        Dim chk1 As Double
        Dim ReplaceMn As Double
        Dim MnQty As Double
        Dim TOTAnQty As Double
        Dim chk2 As Double
        Dim ReplaceAn As Double
        Dim AnQty As Double
        Dim TOTSnQty As Double
        Dim chk3 As Double
        Dim ReplaceSn As Double
        Dim SnQty As Double
        Dim RefCodeNo As Long
        Dim RecTypeNo As Long

        ' When the refresh box is ticked and ReportReload is already True, nothing is rebuilt. In
        ' that case the method only raises the abort flag, hides the progress bar and falls
        ' through to the list settings at the end. Any other call sets ReportReload to True and
        ' rebuilds, so the next call with the box ticked takes this short path.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' The same flag ends the row loop further down, which checks it on every row.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' ReportFilters(9) is also the rectype used in the query. The value 10 gives the
            ' indent heading, and 3 or 5 give the sale order heading. Each branch sets PIID, the
            ' vchtype used in the first half of the query, and resolves the party name with a
            ' different master type. Any other value leaves the heading unchanged and PIID and
            ' PartyCode at 0, so the query then filters on vchtype 0 and partycode 0.
            If ReportFilters.Item(9) = 10 Then
                LableHading.Text = "Pending Indent Details"
                PIID = 31
                PartyCode = MasterData.MasterName2Code(ReportFilters.Item(0), 11, 0)
            ElseIf (ReportFilters.Item(9) = 3) Or (ReportFilters.Item(9) = 5) Then
                LableHading.Text = "Pending Open Sale Orders Details"
                PIID = 12
                PartyCode = MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0)
            End If

            ' Items and columns are both cleared because the column set depends on the unit mode
            ' and the price flag, which can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The five leading columns take indexes 0 to 4. Every later column must be added in
            ' the same order in which the loop advances colno, because both MST and
            ' Throw_Total_Footer are indexed by that position. For example, in "ALL" mode with
            ' prices, the 23 columns put Main Ord. Qty at 6, Main Amount at 10, Alt Ord. Qty at
            ' 12, Alt Amount at 16, Sub Ord. Qty at 18 and Sub Amount at 22.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "ALL" mode, each of the main, alternate and sub quantities gets its own unit,
            ' ordered, adjusted and pending group: 17 columns without prices and 23 with them.
            If ReportFilters.Item(6) = "ALL" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Price and Amount columns exist only when ReportFilters(7) is "Y"; the loop tests
                ' the same flag before writing them, which keeps later indexes aligned.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any unit mode other than "ALL" shows a single group: nine columns in all, or
                ' eleven with prices.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The date range shown is the raw filter range, whichever of duedate or dated the
            ' query filters on.
            If AppGlobals.Comp_CompanyDateType = ADCompDate_AD Then
                Lbl_Header2.Text = "Date From : " + getDateString(CDate(ReportFilters.Item(3))) + " To : " + getDateString(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "Date From : " + Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' All five para values are printed, including blank ones, whereas the query adds a
            ' para filter only for non-blank values.
            Lbl_Header3.Text = "Para 1 : " & ReportFilters.Item(12) & ",Para 2 : " & ReportFilters.Item(13) & ",Para 3 : " & ReportFilters.Item(14) & ",Para 4 : " & ReportFilters.Item(15) & ",Para 5 : " & ReportFilters.Item(16)
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)

            ' Only one of bin name or MC name is shown, depending on InventorySettings.EnableBin,
            ' although the query filters on both codes.
            If InventorySettings.EnableBin = True Then
                Lbl_Header5.Text = "Bin Name : " & ReportFilters.Item(11)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(10)
            End If

            ' MST holds one row's cell texts and has 41 slots (indexes 0 to 40); at most 23 are
            ' used, matching the widest column layout.
            Dim MST(40) As String
            ' Starts empty; each non-blank para filter appends its own " and ..." clause, so with
            ' no para filters nothing is added to the query.
            prmfilter = ""
            vchcode1 = -1
            temp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0)))
            ' The refcode and rectype filters are converted to Long once and written as numbers
            ' into both halves of the query and into their subqueries.
            RefCodeNo = CLng(ReportFilters.Item(8))
            RecTypeNo = CLng(ReportFilters.Item(9))
            ' This is the first half of the UNION ALL and returns the method=1 rows. Its
            ' quantities and amount are sums over the method=1 rows of the same refcode within the
            ' PIID voucher type. The tl and p columns are literal 0 so that both halves return the
            ' same columns under the same names.
            sql_fld = "select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql_fld = sql_fld & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            ' "ALL" mode returns three quantity columns with distinct names (mqty1, aqty1 and
            ' sqty1, each with tl and p partners and a unit name). The single-unit modes return
            ' the same data under qty1, tlqty1, pqty1 and unit, so the loop must read the field
            ' names that match the mode.
            If ReportFilters.Item(6) = "ALL" Then
                sql_fld = sql_fld & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is found through the item's own master1 row: its v1 column feeds
                ' munit, v4 feeds aunit and v8 feeds sunit, and each code is looked up again in
                ' master1 for its name.
                sql_fld = sql_fld & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                sql_fld = sql_fld & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"
                sql_fld = sql_fld & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sql_fld = sql_fld & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"
                sql_fld = sql_fld & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                sql_fld = sql_fld & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql_fld = sql_fld & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                sql_fld = sql_fld & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql_fld = sql_fld & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                sql_fld = sql_fld & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"
                sql_fld = sql_fld & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The amount is negated in SQL and negated again in the loop, so the Amount column
            ' shows the plain sum of method=1 amounts for the refcode. For example, a raw sum of
            ' 5000 is returned as -5000 and displayed as 5000.00.
            sql_fld = sql_fld & " (select sum(amount)*-1 from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as amt,0 as tlamt"

            ' "Due" filters on duedate and any other basis filters on dated. Both bounds are
            ' inclusive, and the dates pass through CDateSt before being placed in the SQL text.
            If ReportFilters.Item(5) = "Due" Then
                sql_fld = sql_fld & "  from vchitemref where  method=1 and rectype = " & RecTypeNo & "  and vchtype in(" & PIID & ")  and duedate>=" & CDateSt(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & CDateSt(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sql_fld = sql_fld & "  from vchitemref where  method=1 and rectype = " & RecTypeNo & "  and vchtype in(" & PIID & ")  and dated>=" & CDateSt(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & CDateSt(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' The item, MC and bin names are resolved to codes and combined with the party code;
            ' these filters, like the para filters, apply only to the method=1 half.
            sql_fld = sql_fld & " and itemcode = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters.Item(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters.Item(11), 130, 0) & " "
            sql_fld = sql_fld & " and partycode = " & PartyCode & ""
            ' ParameterConfigType 0 makes each para name lookup pass -1 as its last argument; any
            ' other value passes prm, the item's parent group code, instead.
            If temp.ParameterConfigType = 0 Then
                ' Each para filter follows one rule. A name that resolves to code 0 is compared as
                ' text with its single quotes doubled, so a value like 5' pipe becomes '5'' pipe'.
                ' A name with a code is compared with the literal prefix "@#@#@#" followed by that
                ' code, so code 42 becomes '@#@#@#42'.
                If ReportFilters.Item(12) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(12), 1, 0, -1)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para1 = '" & Replace(ReportFilters.Item(12) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para1 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(13), 2, 0, -1)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para2 = '" & Replace(ReportFilters.Item(13) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para2 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(14), 3, 0, -1)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para3 = '" & Replace(ReportFilters.Item(14) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para3 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(15) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(15), 4, 0, -1)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para4 = '" & Replace(ReportFilters.Item(15) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para4 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(16) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(16), 5, 0, -1)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para5 = '" & Replace(ReportFilters.Item(16) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para5 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
            Else
                ' prm is computed the same way as the group passed to LoadItemGrpMaster above, so
                ' the lookups below receive that parent group code.
                prm = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(12) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(12), 1, 0, prm)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para1 = '" & Replace(ReportFilters.Item(12) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para1 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(13), 2, 0, prm)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para2 = '" & Replace(ReportFilters.Item(13) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para2 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(14), 3, 0, prm)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para3 = '" & Replace(ReportFilters.Item(14) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para3 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(15) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(15), 4, 0, prm)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para4 = '" & Replace(ReportFilters.Item(15) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para4 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If
                If ReportFilters.Item(16) <> "" Then
                    prno = MasterData.MasterParaName2Code(ReportFilters.Item(16), 5, 0, prm)
                    If prno = 0 Then
                        prmfilter = prmfilter & " and para5 = '" & Replace(ReportFilters.Item(16) & "", "'", "''") & "'"
                    Else
                        prmfilter = prmfilter + " and para5 = '" + "@#@#@#" + CStr(prno) + "'"
                    End If
                End If

            End If

            ' The refno text has its single quotes doubled before being quoted; together with
            ' refcode and rectype, it pins the first half to a single reference.
            sql_fld = sql_fld & prmfilter & "  and refno = '" & Replace(ReportFilters.Item(1) & "", "'", "''") & "' and refcode = " & RefCodeNo & "  and rectype = " & RecTypeNo & ""

            ' Grouping on every selected plain column removes rows that repeat in all of them. The
            ' quantity and amount subqueries do not depend on the row, so every method=1 row of
            ' the result carries the same totals.
            sql_fld = sql_fld + " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5"
            ' UNION ALL matches columns by position, so the second half must keep the same column
            ' count and order as the first, including the tl and amount columns.
            sql_fld = sql_fld + " union all "
            ' The second half returns the method=2 rows of the rectype for the same refcode, one
            ' for each distinct set of grouped columns.
            sql_fld = sql_fld + " select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sql_fld = sql_fld + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters.Item(6) = "ALL" Then
                ' mqty1 is the negated sum of method=2 quantities for the refcode within the
                ' row's voucher of this rectype. The tl columns come from the PIID voucher type and
                ' seed the pending balance in the loop.
                sql_fld = sql_fld & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2 and ip.vchcode=vchitemref.vchcode) as mqty1,"
                sql_fld = sql_fld & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlmqty1,"
                sql_fld = sql_fld & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & ") as pmqty1,"

                sql_fld = sql_fld + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                sql_fld = sql_fld & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2 and ip.vchcode=vchitemref.vchcode) as aqty1,"
                sql_fld = sql_fld & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlaqty1,"
                sql_fld = sql_fld & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & ") as paqty1,"

                sql_fld = sql_fld + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                sql_fld = sql_fld & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2 and ip.vchcode=vchitemref.vchcode) as sqty1,"
                sql_fld = sql_fld & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlsqty1,"
                sql_fld = sql_fld & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & ") as psqty1,"

                sql_fld = sql_fld + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(6) = "Main" Then
                ' In single-unit modes, the same three-column pattern is produced under the shared
                ' qty1, tlqty1 and pqty1 names.
                sql_fld = sql_fld & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2 and ip.vchcode=vchitemref.vchcode) as qty1,"
                sql_fld = sql_fld & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlqty1,"
                sql_fld = sql_fld & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & ") as pqty1,"
                sql_fld = sql_fld + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                sql_fld = sql_fld & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2 and ip.vchcode=vchitemref.vchcode) as qty1,"
                sql_fld = sql_fld & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlqty1,"
                sql_fld = sql_fld & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & ") as pqty1,"
                sql_fld = sql_fld + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                sql_fld = sql_fld & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2 and ip.vchcode=vchitemref.vchcode) as qty1,"
                sql_fld = sql_fld & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlqty1,"
                sql_fld = sql_fld & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & ") as pqty1,"
                sql_fld = sql_fld + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If

            ' tlamt is the plain sum of method=1 amounts for the refcode in the PIID voucher type;
            ' the loop divides it by the matching tl quantity to get the unit price used for
            ' adjusted amounts.
            sql_fld = sql_fld & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecTypeNo & "  and ip.refcode=" & RefCodeNo & "  and ip.method=2) as amt,"
            sql_fld = sql_fld & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & PIID & ")  and ip.refcode=" & RefCodeNo & "  and ip.method=1) as tlamt"


            ' The second half uses the same date basis and range as the first, so an adjustment
            ' outside the range is left out of both the rows and the running balance.
            If ReportFilters.Item(5) = "Due" Then
                sql_fld = sql_fld & "  from vchitemref where method=2 and rectype = " & RecTypeNo & "  and duedate>=" & CDateSt(CDate(ReportFilters.Item(3)), 0, False) & "  and duedate<=" & CDateSt(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                sql_fld = sql_fld & "  from vchitemref where method=2 and rectype = " & RecTypeNo & " and dated>=" & CDateSt(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & CDateSt(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' Apart from the date range, only refcode and rectype restrict this half; the party,
            ' item, MC, bin and para filters are not applied to it.
            sql_fld = sql_fld & " and refcode = " & RefCodeNo & "  and rectype = " & RecTypeNo & ""


            ' Sorting by dated, refno and method puts rows in date order. On the same date and
            ' refno, a method=1 row comes before the method=2 rows, and the running pending
            ' balance is accumulated in this order.
            sql_fld = sql_fld + " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 order by dated,refno,method"
            ' All running totals and first-row flags are zeroed here, once per rebuild, before any
            ' row is read.
            TOTQty = 0
            chk = 0
            ReplaceStr = 0
            NQty = 0
            TOTMnQty = 0
            chk1 = 0
            ReplaceMn = 0
            MnQty = 0
            TOTAnQty = 0
            chk2 = 0
            ReplaceAn = 0
            AnQty = 0
            TOTSnQty = 0
            chk3 = 0
            ReplaceSn = 0
            SnQty = 0

            Dim AdoRs As ADODB.Recordset = New ADODB.Recordset
            ' The Recordset created on the line above is replaced by the one that
            ' RunSqlQueryReturn returns for the built SQL.
            AdoRs = QueryExecutor.RunSqlQueryReturn(sql_fld, 1)
            ' The counter starts at 1 so the bar reaches 100 on the last row: with four rows, it
            ' shows 25, 50, 75 and 100.
            tmp_enter_cnt = 1
            Do While AdoRs.EOF = False
                ' DoEvents lets the form handle input between rows. The loop continues only while
                ' AppGlobals.reportAbort is False, and this method sets it to True only after the
                ' loop, so it must already be False when the rebuild starts.
                Application.DoEvents()
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = (tmp_enter_cnt / AdoRs.RecordCount) * 100
                tmp_enter_cnt = tmp_enter_cnt + 1
                ' The same MST array is reused for every row, so slots 0 to 37 are blanked first.
                ' Otherwise, a column this row skips, such as a price left empty, would show the
                ' previous row's text.
                MST(0) = ""
                MST(1) = ""
                MST(2) = ""
                MST(3) = ""
                MST(4) = ""
                MST(5) = ""
                MST(6) = ""
                MST(7) = ""
                MST(8) = ""
                MST(9) = ""
                MST(10) = ""
                MST(11) = ""
                MST(12) = ""
                MST(13) = ""
                MST(14) = ""
                MST(15) = ""
                MST(16) = ""
                MST(17) = ""
                MST(18) = ""
                MST(19) = ""
                MST(20) = ""
                MST(21) = ""
                MST(22) = ""
                MST(23) = ""
                MST(24) = ""
                MST(25) = ""
                MST(26) = ""
                MST(27) = ""
                MST(28) = ""
                MST(29) = ""
                MST(30) = ""
                MST(31) = ""
                MST(32) = ""
                MST(33) = ""
                MST(34) = ""
                MST(35) = ""
                MST(36) = ""
                MST(37) = ""

                ' colno walks the columns in the order they were added above, and the same index
                ' selects the footer total, so any change to one layout must be made in both
                ' places.
                colno = 0
                ' A method=1 row fills the ordered quantity, price and amount for each unit group
                ' and leaves the adjusted and pending cells blank.
                If AdoRs.Fields("method").Value = 1 Then
                    MST(colno) = AdoRs.Fields("refno").Value
                    colno = colno + 1
                    If AppGlobals.Comp_CompanyDateType = ADCompDate_AD Then
                        MST(colno) = getDateString(CDate(AdoRs.Fields("dated").Value))
                    Else
                        MST(colno) = Format((AdoRs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    colno = colno + 1
                    MST(colno) = Trim(AdoRs.Fields("vchno").Value)
                    colno = colno + 1
                    ' The voucher type is shown by the short name that
                    ' MasterData.Vchtype2ShortName gives for it, rather than by its number.
                    MST(colno) = MasterData.Vchtype2ShortName(AdoRs.Fields("vchtype").Value)
                    colno = colno + 1
                    MST(colno) = AdoRs.Fields("pname").Value
                    colno = colno + 1
                    If ReportFilters.Item(6) = "ALL" Then
                        MST(colno) = AdoRs.Fields("munit").Value
                        colno = colno + 1
                        MST(colno) = FormatAmount(AdoRs.Fields("mqty1").Value, 2)
                        ' Footer totals are kept as formatted strings. A blank entry starts at 0,
                        ' CDbl parses the stored text before the row's value is added, and the sum
                        ' is stored again rounded to two decimals.
                        If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                        Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("mqty1").Value), 2)
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the amount divided by the ordered quantity. For example,
                            ' with amt returned as -5000 and mqty1 as 100, Price shows 50.00 and
                            ' Amount shows 5000.00, and 5000 is added to the Amount footer.
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1) / AdoRs.Fields("mqty1").Value, 2)
                            colno = colno + 1
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("amt").Value) * -1, 2)
                            colno = colno + 1
                        End If
                        ' The alternate and sub groups repeat the main group's pattern with aqty1
                        ' and sqty1, each dividing the same amt by its own quantity.
                        MST(colno) = AdoRs.Fields("aunit").Value
                        colno = colno + 1
                        MST(colno) = FormatAmount(AdoRs.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                        Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("aqty1").Value), 2)
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        If ReportFilters.Item(7) = "Y" Then
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1) / AdoRs.Fields("aqty1").Value, 2)
                            colno = colno + 1
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("amt").Value) * -1, 2)
                            colno = colno + 1
                        End If
                        MST(colno) = AdoRs.Fields("sunit").Value
                        colno = colno + 1
                        MST(colno) = FormatAmount(AdoRs.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                        Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("sqty1").Value), 2)
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1

                        If ReportFilters.Item(7) = "Y" Then
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1) / AdoRs.Fields("sqty1").Value, 2)
                            colno = colno + 1
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("amt").Value) * -1, 2)
                            colno = colno + 1
                        End If
                    Else
                        ' Single-unit modes fill one group from qty1 and unit, with the same
                        ' layout and the same footer rule.
                        MST(colno) = AdoRs.Fields("unit").Value
                        colno = colno + 1
                        MST(colno) = FormatAmount(AdoRs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                        Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("qty1").Value), 2)
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        If ReportFilters.Item(7) = "Y" Then
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1) / AdoRs.Fields("qty1").Value, 2)
                            colno = colno + 1
                            MST(colno) = FormatAmount((AdoRs.Fields("amt").Value * -1), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("amt").Value) * -1, 2)
                            colno = colno + 1
                        End If
                    End If
                    ' The row's voucher code, series and voucher type are stored in the item's
                    ' Tag, joined by semicolons with a trailing one, rather than in a column.
                    mast_list = New ListViewItem(MST)
                    mast_list.Tag = AdoRs.Fields("vchcode").Value & ";" & AdoRs.Fields("series").Value & ";" & AdoRs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(mast_list)
                Else
                    MST(colno) = AdoRs.Fields("refno").Value
                    colno = colno + 1
                    If AppGlobals.Comp_CompanyDateType = ADCompDate_AD Then
                        MST(colno) = getDateString(CDate(AdoRs.Fields("dated").Value))
                    Else
                        MST(colno) = Format((AdoRs.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    colno = colno + 1
                    MST(colno) = Trim(AdoRs.Fields("vchno").Value)
                    colno = colno + 1
                    MST(colno) = MasterData.Vchtype2ShortName(AdoRs.Fields("vchtype").Value)
                    colno = colno + 1

                    MST(colno) = AdoRs.Fields("pname").Value
                    colno = colno + 1

                    If ReportFilters.Item(6) = "ALL" Then
                        MST(colno) = AdoRs.Fields("munit").Value
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        ' The adjusted quantity is shown and totalled as a magnitude, whatever its
                        ' sign: -30 and 30 both appear as 30.00, and both add 30 to the footer.
                        If AdoRs.Fields("mqty1").Value < 0 Then
                            MST(colno) = FormatAmount(AdoRs.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("mqty1").Value * -1), 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(AdoRs.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("mqty1").Value), 2)
                            colno = colno + 1
                        End If

                        ' A null tl quantity, which the SUM gives when the refcode has no method=1
                        ' rows in the PIID voucher type, seeds the balance with 0.
                        If IsDBNull(AdoRs.Fields("tlmqty1").Value) = True Then
                            MnQty = 0
                        Else
                            MnQty = AdoRs.Fields("tlmqty1").Value
                        End If
                        ' The recordset field itself is negated, so every later read of mqty1 in
                        ' this row sees the flipped value. That is why the amount below multiplies
                        ' by -1 again to get the quantity as returned.
                        AdoRs.Fields("mqty1").Value = AdoRs.Fields("mqty1").Value * -1
                        ' The tl seed is added only on the first method=2 row, and later rows add
                        ' to the carried total. For example, with tlmqty1 100 and two vouchers
                        ' returning mqty1 30 and 50, the field becomes -30 and then -50, and the
                        ' pending column shows 70.00 and then 20.00.
                        If chk1 = 0 Then
                            TOTMnQty = MnQty + AdoRs.Fields("mqty1").Value
                            chk1 = 1
                        Else
                            ReplaceMn = TOTMnQty + AdoRs.Fields("mqty1").Value
                            TOTMnQty = ReplaceMn
                        End If
                        ' Pending is also shown as a magnitude, so a balance of -15 appears as
                        ' 15.00; pending is never added to the footer.
                        If TOTMnQty < 0 Then
                            MST(colno) = FormatAmount((TOTMnQty * -1), 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(TOTMnQty, 2)
                            colno = colno + 1
                        End If

                        ' When prices are on, a null tl quantity leaves both price cells blank by
                        ' advancing colno twice. Otherwise, price is tlamt divided by tlmqty1, and
                        ' amount is that price times the quantity as returned. With tlamt 5000,
                        ' tlmqty1 100 and mqty1 30, Price shows 50.00 and Amount shows 1500.00.
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(AdoRs.Fields("tlmqty1").Value) = True Then
                                colno = colno + 1
                                colno = colno + 1
                            Else
                                MST(colno) = FormatAmount(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlmqty1").Value, 2)
                                colno = colno + 1
                                MST(colno) = FormatAmount((AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlmqty1").Value * (AdoRs.Fields("mqty1").Value * -1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlmqty1").Value * (AdoRs.Fields("mqty1").Value * -1)), 2)
                                colno = colno + 1
                            End If
                        End If

                        ' The alternate group repeats the main group's steps with aqty1, tlaqty1
                        ' and the An running state.
                        MST(colno) = AdoRs.Fields("aunit").Value
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        If AdoRs.Fields("aqty1").Value < 0 Then
                            MST(colno) = FormatAmount(AdoRs.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("aqty1").Value * -1), 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(AdoRs.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("aqty1").Value), 2)
                            colno = colno + 1
                        End If
                        If IsDBNull(AdoRs.Fields("tlaqty1").Value) = True Then
                            AnQty = 0
                        Else
                            AnQty = AdoRs.Fields("tlaqty1").Value
                        End If
                        AdoRs.Fields("aqty1").Value = AdoRs.Fields("aqty1").Value * -1
                        If chk2 = 0 Then
                            TOTAnQty = AnQty + AdoRs.Fields("aqty1").Value
                            chk2 = 1
                        Else
                            ReplaceAn = TOTAnQty + AdoRs.Fields("aqty1").Value
                            TOTAnQty = ReplaceAn
                        End If
                        If TOTAnQty < 0 Then
                            MST(colno) = FormatAmount(TOTAnQty * -1, 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(TOTAnQty, 2)
                            colno = colno + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(AdoRs.Fields("tlaqty1").Value) = True Then
                                colno = colno + 1
                                colno = colno + 1
                            Else
                                MST(colno) = FormatAmount(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlaqty1").Value, 2)
                                colno = colno + 1
                                MST(colno) = FormatAmount((AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlaqty1").Value * (AdoRs.Fields("aqty1").Value * -1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlaqty1").Value * (AdoRs.Fields("aqty1").Value * -1)), 2)
                                colno = colno + 1
                            End If
                        End If
                        ' The sub group repeats them with sqty1, tlsqty1 and the Sn running state.
                        MST(colno) = AdoRs.Fields("sunit").Value
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        If AdoRs.Fields("sqty1").Value < 0 Then
                            MST(colno) = FormatAmount(AdoRs.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("sqty1").Value * -1), 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(AdoRs.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("sqty1").Value), 2)
                            colno = colno + 1
                        End If
                        If IsDBNull(AdoRs.Fields("tlsqty1").Value) = True Then
                            SnQty = 0
                        Else
                            SnQty = AdoRs.Fields("tlsqty1").Value
                        End If
                        AdoRs.Fields("sqty1").Value = AdoRs.Fields("sqty1").Value * -1
                        If chk3 = 0 Then
                            TOTSnQty = SnQty + AdoRs.Fields("sqty1").Value
                            chk3 = 1
                        Else
                            ReplaceSn = TOTSnQty + AdoRs.Fields("sqty1").Value
                            TOTSnQty = ReplaceSn
                        End If
                        If TOTSnQty < 0 Then
                            MST(colno) = FormatAmount(TOTSnQty * -1, 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(TOTSnQty, 2)
                            colno = colno + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(AdoRs.Fields("tlsqty1").Value) = True Then
                                colno = colno + 1
                                colno = colno + 1
                            Else
                                MST(colno) = FormatAmount(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlsqty1").Value, 2)
                                colno = colno + 1
                                MST(colno) = FormatAmount((AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlsqty1").Value * (AdoRs.Fields("sqty1").Value * -1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlsqty1").Value * (AdoRs.Fields("sqty1").Value * -1)), 2)
                                colno = colno + 1
                            End If
                        End If
                    Else
                        ' Single-unit modes run the same steps once, on qty1 and tlqty1, with the
                        ' unsuffixed running state.
                        MST(colno) = AdoRs.Fields("unit").Value
                        colno = colno + 1
                        MST(colno) = ""
                        colno = colno + 1
                        If AdoRs.Fields("qty1").Value < 0 Then
                            MST(colno) = FormatAmount(AdoRs.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("qty1").Value * -1), 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(AdoRs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("qty1").Value), 2)
                            colno = colno + 1
                        End If
                        If IsDBNull(AdoRs.Fields("tlqty1").Value) = True Then
                            NQty = 0
                        Else
                            NQty = AdoRs.Fields("tlqty1").Value
                        End If
                        AdoRs.Fields("qty1").Value = AdoRs.Fields("qty1").Value * -1
                        If chk = 0 Then
                            TOTQty = NQty + AdoRs.Fields("qty1").Value
                            chk = 1
                        Else
                            ReplaceStr = TOTQty + AdoRs.Fields("qty1").Value
                            TOTQty = ReplaceStr
                        End If
                        If TOTQty < 0 Then
                            MST(colno) = FormatAmount(TOTQty * -1, 2)
                            colno = colno + 1
                        Else
                            MST(colno) = FormatAmount(TOTQty, 2)
                            colno = colno + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If IsDBNull(AdoRs.Fields("tlqty1").Value) = True Then
                                colno = colno + 1
                                colno = colno + 1
                            Else
                                MST(colno) = FormatAmount(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlqty1").Value, 2)
                                colno = colno + 1
                                MST(colno) = FormatAmount((AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlqty1").Value * (AdoRs.Fields("qty1").Value * -1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = FormatAmount(CDbl(Throw_Total_Footer(colno)) + CDbl(AdoRs.Fields("tlamt").Value / AdoRs.Fields("tlqty1").Value * (AdoRs.Fields("qty1").Value * -1)), 2)
                                colno = colno + 1
                            End If
                        End If
                    End If

                    ' Rows are added in recordset order, so the list keeps the query's date, refno
                    ' and method sort.
                    mast_list = New ListViewItem(MST)
                    mast_list.Tag = AdoRs.Fields("vchcode").Value & ";" & AdoRs.Fields("series").Value & ";" & AdoRs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(mast_list)
                End If
                ' An abort leaves the loop before this move, and the Close below runs either way.
                AdoRs.MoveNext()
            Loop
            AdoRs.Close()
        End If
        ' These list settings run on both paths, including the short refresh path that skips the
        ' rebuild.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' reportAbort ends up True after every call, whichever path ran.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
