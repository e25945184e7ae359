' Builds a detailed pending job-work report in a ListView for one party, one item and one
' reference number, filtered by date range and up to five parameter values. The report is filled
' from a single union query over vchitemref. Method 1 rows show ordered quantities, and method 2
' rows show adjusted quantities plus a running pending balance. Rows come back ordered by date,
' reference and method, and they are walked in that order. The balance and the flags that carry it
' from one adjustment row to the next live in locals. Totals for each column are added into
' Throw_Total_Footer, so each footer slot lines up with the grid column of the same index.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class MixReport2
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the party name, 1 the reference number, 2 the item
    ''' name, 3 and 4 the from and to dates, and 5 picks due-date ("Due") or voucher-date filtering.
    ''' Index 6 is the unit mode ("All", "Main", "Alternate" or "Sub"), 7 is "Y" to show price and
    ''' amount columns, 8 and 9 are the refcode and rectype values, and 10 to 14 are the five
    ''' parameter names. ReportReload is written back to the caller so that a later call can skip
    ''' the rebuild.
    ''' </summary>
    Public Sub loadPendingJobChargesChallansSaleParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This local Integer counts rows for the progress bar. It is separate from the Boolean
        ' AppGlobals.tmpentercnt that is set at the end of the method.
        Dim tmpentercnt As Integer
        ' The grid is rebuilt only when ReportReload is still False, or when the Refresh box is
        ' unchecked. Otherwise the current grid is left as it is, and only the finishing flags are
        ' set and the progress bar is hidden.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Set before any work is done, so that a following call with RefreshReport checked
            ' takes the skip branch above instead of running the query again.
            ReportReload = True
            Dim VchFilt As String = "11,4,39"
            LableHading.Text = "Pending Job Work for Sales Parameter Detailed"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header labels, the footer labels and the footer totals array are handed to
            ' blank_Label before any rows are added. The accumulation below treats a footer slot
            ' that is empty or blank after Trim as zero.
            Call blank_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call blank_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Loads the item-group configuration for the item named in ReportFilters(2). Its
            ' ParameterConfigType later decides how the five parameter names are turned into codes
            ' for the WHERE clause.
            Dim MastConfigStruct As MasterConfig.udtMasterItemGrp = MasterPref.LoadItemGrpMaster(MasterObj.MasterCode2ParGrpCode(MasterObj.MasterName2Code(ReportFilters(2), 6, 0)))
            ' The six fixed columns come first. The loop fills VchItemRefRecord in exactly this
            ' column order, and cntColumn doubles as the footer index, so any new column must be
            ' added here and at the matching place in both row branches.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' In "All" mode there are three groups (main, alternate, sub) of Unit, Ord. Qty, Adj.
            ' Qty and Pending Qty. With ReportFilters(7) = "Y" each group also gets a Price column
            ' and one Amount column closes the row. That gives 6 + 15 + 1 = 22 columns with
            ' prices, or 6 + 12 = 18 without.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' Each Price column sits right after its group's Pending Qty. The row code writes
                ' a price at the same position only when the same "Y" test holds, so the two must
                ' stay in step.
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Else
                ' Any unit mode other than "All" uses one group of four quantity columns: 6 + 4 =
                ' 10 columns, or 12 with Price and Amount.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Shows all five parameter codes from ReportFilters(10) to (14) converted to names,
            ' whether or not they were filled in.
            Lbl_Header3.Text = "Para 1 : " & MasterObj.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterObj.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & MasterObj.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & MasterObj.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & MasterObj.MasterParameterCode2Name(ReportFilters(14))
            ' When the company date type equals DateTypeAD, both range ends are passed through
            ' GetNepaliDate. Otherwise they are formatted as dd-MM-yyyy. The row dates below
            ' follow the same rule.
            If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                Lbl_Header2.Text = "From : " & GetNepaliDate(ReportFilters(3)) & " To : " & GetNepaliDate(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            Dim JoinStr As String
            ' JoinStr is appended to every correlated "ip" subquery. It limits the sums to the
            ' same date window as the outer rows, using duedate or dated according to
            ' ReportFilters(5), and to rows whose para1 to para5 match the outer row. Sums
            ' therefore never mix different parameter combinations.
            If ReportFilters(5) = "Due" Then
                JoinStr = " and ip.duedate>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and ip.duedate<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            Else
                JoinStr = " and ip.dated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and ip.dated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            End If
            Dim sqlStr As String
            ' Holds one grid row; indexes 0 to 40 exist. The widest layout uses index 21 at most,
            ' and the loop clears slots 0 to 37 before each row so that values from the previous
            ' row do not carry over.
            Dim VchItemRefRecord(40) As String
            ' For method 2 rows, TmpLastPrice and its Main, Alt and Sub versions carry the running
            ' pending quantity, not a price. TmpQty1 and its versions are 0/1 flags that mark
            ' whether the first adjustment row has been seen. TmpTotalQty and its versions hold
            ' that row's tl total.
            Dim TmpLastPrice, TmpQty1, TmpTotalPrice, TmpTotalQty, TmpTotalAmt, TmpAmt1 As Double
            Dim TmpLastMainPrice, TmpMainQty1, TmpTotalMainPrice, TmpTotalMainQty As Double
            Dim TmpLastAltPrice, TmpAltQty1, TmpTotalAltPrice, TmpTotalAltQty As Double
            Dim TmpLastSubPrice, TmpSubQty1, TmpTotalSubPrice, TmpTotalSubQty As Double
            Dim rsTmpReg As New ADODB.Recordset
            Dim cntColumn, TmpParaCode As Integer
            ' Parameter-group code of the item. It is used only when the item's parameters are not
            ' configured by material; otherwise -1 is passed to MasterParaName2Code.
            Dim TmpMasterCode As Long = -1
            Dim WhereClause As String
            ' WhereClause is built up during the first select and is not cleared before the
            ' second. The second select therefore gets the first select's parameter conditions
            ' followed by a fresh copy of them.
            WhereClause = ""
            ' The first half of the union returns method 1 rows, which are shown as order lines.
            ' series, the item name and the party name are pulled through correlated lookups into
            ' tran1 and master1.
            sqlStr = "select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sqlStr += "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' In "All" mode, each order row's mqty1, aqty1 and sqty1 are sums over every
                ' method 1 row for the same item, rectype and refcode inside JoinStr. They are not
                ' limited to this voucher or this party. The tl and p columns are filled with 0 so
                ' both union halves have matching columns.
                sqlStr += " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name comes from the master1 row whose code is held in the item's v1
                ' column (main). The alternate and sub units below use v4 and v8 in the same way.
                sqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                sqlStr += " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sqlStr += " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes alias the chosen quantity sum as qty1 and the unit as
                ' unit. The loop reads these generic names whenever the mode is not "All".
                sqlStr += " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sqlStr += " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sqlStr += " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as qty1,0 as tlqty1,0 as pqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt is the MarkupPrice sum over the same method 1 set. The loop divides it by the
            ' shown quantity to get the Price column. tlamt is 0 in this half.
            sqlStr += " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " " & " and ip.itemcode=vchitemref.itemcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' Outer filter for order rows: method 1 and the given rectype, with duedate or
                ' dated inside the range. The dates are inserted as FormatDateTime GeneralDate
                ' text.
                sqlStr += "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & " " & " and duedate>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " " & " and duedate<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            Else
                sqlStr += "  from vchitemref where  method=1 and rectype = " & ReportFilters(9) & " " & " and dated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " " & " and dated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            End If
            ' Restricts to the single item and party named in the filters. MasterName2Code is
            ' called with 6 for the item and 2 for the party.
            sqlStr += " and itemcode = " & MasterObj.MasterName2Code(ReportFilters(2), 6, 0) & "  " '' item code----
            sqlStr += " and partycode =  " & MasterObj.MasterName2Code(ReportFilters(0), 2, 0) & "" '' party code
            ' Single quotes in the reference number are doubled before it is placed inside the
            ' quoted SQL literal. refcode and rectype are inserted as they stand.
            sqlStr += " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ' Only order rows whose voucher has matissrectype 2 in tran1 are kept. The second half
            ' of the union has no such condition.
            sqlStr += " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(2))"
            '' for Parameterised Party/Item 
            If MastConfigStruct.ParameterConfigType = MasterConfig.udtParConfigType.ParameterType.ParByMaterial Then
                ' An empty filter adds no condition for that parameter, so any value matches.
                If ReportFilters(10) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        WhereClause += " and para1 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        WhereClause += " and para2 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        WhereClause += " and para3 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        WhereClause += " and para4 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    ' Same test as the four blocks above, written on one line for para5.
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(14), 5, 0, -1) : If TmpParaCode = 0 Then WhereClause += " and para5 = '" & ReportFilters(14) & "'" Else WhereClause += " and para5 = '@#@#@#" & TmpParaCode & "'"
                End If
            Else
                ' Otherwise the item's parameter-group code is passed to every name lookup, so
                ' names are resolved inside that group. The condition text is built the same way
                ' as in the branch above.
                TmpMasterCode = MasterObj.MasterCode2ParGrpCode(MasterObj.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(10), 1, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        WhereClause += " and para1 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(11), 2, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        WhereClause += " and para2 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(12), 3, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        WhereClause += " and para3 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(13), 4, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        WhereClause += " and para4 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(14), 5, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        WhereClause += " and para5 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
            End If
            ' Grouping by every selected key column folds identical method 1 rows into one grid
            ' line. The subquery sums already cover all matching rows.
            sqlStr += WhereClause & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
            ' UNION ALL keeps both halves without removing duplicates. The ORDER BY at the end
            ' sorts the combined result.
            sqlStr += " union all "
            ' The second half returns method 2 rows, which are shown as adjustment lines. The
            ' column list and order match the first half so the union lines up.
            sqlStr += " select dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            sqlStr += "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' The adjusted quantity for this voucher is the sum of its method 2 rows,
                ' multiplied by -1. For example, a raw sum of -30 gives 30 here. The loop later
                ' takes the absolute value for display and flips the sign back for the balance.
                sqlStr += " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as mqty1,"
                ' tlmqty1 is the total ordered (method 1) main quantity for this item and party
                ' inside JoinStr. The running pending balance starts from this value.
                sqlStr += " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlmqty1,"
                ' pmqty1 sums this voucher's main quantity over every method, without the JoinStr
                ' window.
                sqlStr += " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & ") as pmqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' Same three-sum pattern for alternate units (aqty1, tlaqty1, paqty1) and, below,
                ' for sub units.
                sqlStr += " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as aqty1,"
                sqlStr += " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlaqty1,"
                sqlStr += " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & ") as paqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                sqlStr += " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as sqty1,"
                sqlStr += " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlsqty1,"
                sqlStr += " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & ") as psqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes use the same pattern under the names qty1, tlqty1 and
                ' pqty1.
                sqlStr += " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as qty1,"
                sqlStr += " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlqty1,"
                sqlStr += " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                sqlStr += " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as qty1,"
                sqlStr += " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlqty1,"
                sqlStr += " (select sum(altqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                sqlStr += " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as qty1,"
                sqlStr += " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlqty1,"
                sqlStr += " (select sum(subqty) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & ") as pqty1,"
                sqlStr += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' amt here is the voucher's method 2 MarkupPrice sum, multiplied by -1. tlamt is the
            ' total method 1 MarkupPrice for this item and party. The loop divides tlamt by the tl
            ' quantity to get an average rate.
            sqlStr += " (select sum(MarkupPrice)*-1 from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.vchcode=vchitemref.vchcode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=2 " & JoinStr & ") as amt,"
            sqlStr += " (select sum(MarkupPrice) from vchitemref as ip where ip.rectype = " & ReportFilters(9) & " and ip.itemcode=vchitemref.itemcode and ip.partycode=vchitemref.partycode " & " and ip.vchtype<>0  " & "   and ip.refcode=" & ReportFilters(8) & " " & " and ip.method=1 " & JoinStr & ") as tlamt"
            If ReportFilters(5) = "Due" Then
                ' Outer filter for adjustment rows: method 2 and the same rectype and date window
                ' as the order rows.
                sqlStr += "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " " & " and duedate>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " " & " and duedate<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            Else
                sqlStr += "  from vchitemref where method=2 and rectype = " & ReportFilters(9) & " and dated>=" & FormatDateTime(CDate(ReportFilters(3)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & " " & " and dated<=" & FormatDateTime(CDate(ReportFilters(4)), Microsoft.VisualBasic.DateFormat.GeneralDate, False) & ""
            End If
            ' The same item, party, reference, refcode and rectype restrictions as the first half.
            sqlStr += " and itemcode = " & MasterObj.MasterName2Code(ReportFilters(2), 6, 0) & "  " '' item code----
            sqlStr += " and partycode =  " & MasterObj.MasterName2Code(ReportFilters(0), 2, 0) & "" '' party code
            sqlStr += " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & ReportFilters(8) & "  and rectype = " & ReportFilters(9) & ""
            ''_______________________________________ WhereClause ______________________________________________
            ''_________________ get para Select 
            '' for Parameterised Party/Item 
            If MastConfigStruct.ParameterConfigType = MasterConfig.udtParConfigType.ParameterType.ParByMaterial Then
                If ReportFilters(10) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        WhereClause += " and para1 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        WhereClause += " and para2 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        WhereClause += " and para3 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        WhereClause += " and para4 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(14), 5, 0, -1) : If TmpParaCode = 0 Then WhereClause += " and para5 = '" & ReportFilters(14) & "'" Else WhereClause += " and para5 = '@#@#@#" & TmpParaCode & "'"
                End If
            Else
                TmpMasterCode = MasterObj.MasterCode2ParGrpCode(MasterObj.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(10), 1, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        WhereClause += " and para1 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(11), 2, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        WhereClause += " and para2 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(12), 3, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        WhereClause += " and para3 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(13), 4, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        WhereClause += " and para4 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    TmpParaCode = MasterObj.MasterParaName2Code(ReportFilters(14), 5, 0, TmpMasterCode)
                    If TmpParaCode = 0 Then
                        WhereClause += " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        WhereClause += " and para5 = '@#@#@#" & TmpParaCode & "'"
                    End If
                End If
            End If
            ' Sorting by dated, then refno, then method puts an order row before the adjustments
            ' of the same date and reference. The running balance in the loop follows this order.
            sqlStr += WhereClause & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"
            ' Every total and first-row flag starts at zero, so the running balance begins fresh
            ' on each rebuild.
            TmpLastPrice = 0 : TmpQty1 = 0 : TmpTotalPrice = 0 : TmpTotalQty = 0 : TmpTotalAmt = 0 : TmpAmt1 = 0
            TmpLastMainPrice = 0 : TmpMainQty1 = 0 : TmpTotalMainPrice = 0 : TmpTotalMainQty = 0
            TmpLastAltPrice = 0 : TmpAltQty1 = 0 : TmpTotalAltPrice = 0 : TmpTotalAltQty = 0
            TmpLastSubPrice = 0 : TmpSubQty1 = 0 : TmpTotalSubPrice = 0 : TmpTotalSubQty = 0

            ' The whole union query is run once, and its rows are read forward with MoveNext.
            rsTmpReg = QueryExecutor.RunSqlQueryReturn(sqlStr, 1)
            tmpentercnt = 1
            ' Each record becomes exactly one grid row. Method 1 and method 2 records are laid out
            ' differently.
            Do While rsTmpReg.EOF = False
                ' Stops filling the grid once AppGlobals.reportAbort is set. Rows already added
                ' stay in the list.
                If AppGlobals.reportAbort Then Exit Do
                ' The counter starts at 1, so with 4 records the bar shows 25, 50, 75 and then
                ' 100.
                PrgressBar.Value = (tmpentercnt / rsTmpReg.RecordCount) * 100
                tmpentercnt = tmpentercnt + 1
                ' Clears the row buffer so that columns this record skips do not keep values from
                ' the previous record.
                For i = 0 To 37
                    VchItemRefRecord(i) = ""
                Next
                cntColumn = 0
                ' Method 1 rows fill the Ord. Qty columns and leave Adj. Qty and Pending Qty
                ' empty.
                If rsTmpReg.Fields("method").Value = 1 Then
                    ' TmpAmt1 is the absolute value of amt, or 0 when it is null. For example,
                    ' -1200 becomes 1200.
                    If IsDBNull(rsTmpReg.Fields("amt").Value) Then TmpAmt1 = 0 Else If rsTmpReg.Fields("amt").Value < 0 Then TmpAmt1 = rsTmpReg.Fields("amt").Value * -1 Else TmpAmt1 = rsTmpReg.Fields("amt").Value
                    ' The six fixed columns are filled in header order. cntColumn advances after
                    ' each one, so it ends at 6 when the quantity columns start.
                    VchItemRefRecord(cntColumn) = rsTmpReg.Fields("refno").Value : cntColumn = cntColumn + 1
                    ' Uses the same date rule as the header, for both the voucher date and the due
                    ' date.
                    If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                        VchItemRefRecord(cntColumn) = GetNepaliDate(rsTmpReg.Fields("dated").Value)
                    Else
                        VchItemRefRecord(cntColumn) = Format(rsTmpReg.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    cntColumn = cntColumn + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                        VchItemRefRecord(cntColumn) = GetNepaliDate(rsTmpReg.Fields("duedate").Value)
                    Else
                        VchItemRefRecord(cntColumn) = Format(rsTmpReg.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    cntColumn = cntColumn + 1
                    VchItemRefRecord(cntColumn) = Trim(rsTmpReg.Fields("vchno").Value) : cntColumn = cntColumn + 1
                    ' The numeric vchtype is shown as the short name returned by
                    ' Vchtype2ShortName.
                    VchItemRefRecord(cntColumn) = MasterObj.Vchtype2ShortName(rsTmpReg.Fields("vchtype").Value) : cntColumn = cntColumn + 1
                    VchItemRefRecord(cntColumn) = rsTmpReg.Fields("pname").Value : cntColumn = cntColumn + 1

                    ' The "All" layout fills three unit groups. Price cells are written only when
                    ' ReportFilters(7) = "Y", which keeps the indexes equal to the columns added
                    ' at the top.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rsTmpReg.Fields("munit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("munit").Value
                        cntColumn = cntColumn + 1
                        ' Footer totals are kept as formatted strings and read back with CDbl. A
                        ' blank slot is first set to 0. For example, "1,250.00" plus 10 becomes
                        ' "1,260.00" in a culture with a comma group separator, and CDbl must be
                        ' able to read FormatNumber's output.
                        VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                        Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("mqty1").Value), 2)
                        cntColumn = cntColumn + 1
                        ' These blanks fill the Adj. Qty and Pending Qty cells of an order row.
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty pending 
                        ' Price per unit is the absolute amount divided by the shown quantity. For
                        ' example, 1200 / 40 gives 30.00.
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = FormatNumber(TmpAmt1 / rsTmpReg.Fields("mqty1").Value, 2) : cntColumn = cntColumn + 1
                        If Not IsDBNull(rsTmpReg.Fields("aunit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("aunit").Value
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                        Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("aqty1").Value), 2)
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty pending 
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = FormatNumber(TmpAmt1 / rsTmpReg.Fields("aqty1").Value, 2) : cntColumn = cntColumn + 1
                        If Not IsDBNull(rsTmpReg.Fields("sunit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("sunit").Value
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                        Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("sqty1").Value), 2)
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty pending 
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = FormatNumber(TmpAmt1 / rsTmpReg.Fields("sqty1").Value, 2) : cntColumn = cntColumn + 1
                        If ReportFilters(7) = "Y" Then
                            ' The Amount cell shows the absolute order amount, and the same value
                            ' is added into the footer slot with the same index.
                            VchItemRefRecord(cntColumn) = FormatNumber(TmpAmt1, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + TmpAmt1, 2)
                            cntColumn = cntColumn + 1
                        End If
                    Else
                        ' The single-unit layout uses the generic unit and qty1 fields, with the
                        ' same order of cells and footer rules as one group above.
                        If Not IsDBNull(rsTmpReg.Fields("unit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("unit").Value
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                        Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("qty1").Value), 2)
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty pending 
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = FormatNumber(TmpAmt1 / rsTmpReg.Fields("qty1").Value, 2) : cntColumn = cntColumn + 1
                        If ReportFilters(7) = "Y" Then
                            VchItemRefRecord(cntColumn) = FormatNumber(TmpAmt1, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + TmpAmt1, 2)
                            cntColumn = cntColumn + 1
                        End If
                    End If
                    Dim ItemList As ListViewItem
                    ' The ListViewItem takes the whole buffer. The first entry becomes the item
                    ' text and the rest become subitems.
                    ItemList = New ListViewItem(VchItemRefRecord)
                    ' The Tag records the voucher code, series and voucher type, each followed by
                    ' a semicolon. For example, vchcode 125, series 3 and vchtype 7 give
                    ' "125;3;7;".
                    ItemList.Tag = rsTmpReg.Fields("vchcode").Value & ";" & rsTmpReg.Fields("series").Value & ";" & rsTmpReg.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ItemList)
                Else
                    ' TmpTotalAmt is the absolute total order amount (tlamt) for the item and
                    ' party, or 0 when null. The rate and Amount cells of an adjustment row are
                    ' based on it.
                    If IsDBNull(rsTmpReg.Fields("tlamt").Value) Then TmpTotalAmt = 0 Else If rsTmpReg.Fields("tlamt").Value < 0 Then TmpTotalAmt = rsTmpReg.Fields("tlamt").Value * -1 Else TmpTotalAmt = rsTmpReg.Fields("tlamt").Value
                    VchItemRefRecord(cntColumn) = rsTmpReg.Fields("refno").Value : cntColumn = cntColumn + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                        VchItemRefRecord(cntColumn) = GetNepaliDate(rsTmpReg.Fields("dated").Value)
                    Else
                        VchItemRefRecord(cntColumn) = Format(rsTmpReg.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    cntColumn = cntColumn + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                        VchItemRefRecord(cntColumn) = GetNepaliDate(rsTmpReg.Fields("duedate").Value)
                    Else
                        VchItemRefRecord(cntColumn) = Format(rsTmpReg.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    cntColumn = cntColumn + 1
                    VchItemRefRecord(cntColumn) = Trim(rsTmpReg.Fields("vchno").Value) : cntColumn = cntColumn + 1
                    VchItemRefRecord(cntColumn) = MasterObj.Vchtype2ShortName(rsTmpReg.Fields("vchtype").Value) : cntColumn = cntColumn + 1
                    VchItemRefRecord(cntColumn) = rsTmpReg.Fields("pname").Value : cntColumn = cntColumn + 1
                    ' Adjustment rows leave Ord. Qty empty, show the adjusted quantity in Adj.
                    ' Qty, and show the running balance in Pending Qty for each unit group.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rsTmpReg.Fields("munit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("munit").Value
                        cntColumn = cntColumn + 1
                        ' This blank fills the Ord. Qty cell. The adjusted quantity is written
                        ' next, into the Adj. Qty cell.
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        ' The adjusted quantity is displayed and totalled as a non-negative number
                        ' whatever its sign, so the footer adds magnitudes.
                        If rsTmpReg.Fields("mqty1").Value < 0 Then
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("mqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("mqty1").Value * -1), 2)
                            cntColumn = cntColumn + 1
                        Else
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("mqty1").Value), 2)
                            cntColumn = cntColumn + 1
                        End If
                        ' The ordered total for this item and party, or 0 if there were no order
                        ' rows.
                        If IsDBNull(rsTmpReg.Fields("tlmqty1").Value) Then TmpTotalMainQty = 0 Else TmpTotalMainQty = rsTmpReg.Fields("tlmqty1").Value
                        ' Writes the negated value back into the recordset field. mqty1 then holds
                        ' the raw method 2 sum again, and the balance on the next line uses that
                        ' signed value.
                        rsTmpReg.Fields("mqty1").Value = rsTmpReg.Fields("mqty1").Value * -1
                        ' The first adjustment row starts the balance from the ordered total, and
                        ' later rows add to the previous balance. For example, if tlmqty1 is 100
                        ' and the raw sums are -30 and then -20, the Pending column shows 70 and
                        ' then 50.
                        If TmpMainQty1 = 0 Then TmpLastMainPrice = TmpTotalMainQty + rsTmpReg.Fields("mqty1").Value : TmpMainQty1 = 1 Else TmpTotalMainPrice = TmpLastMainPrice + rsTmpReg.Fields("mqty1").Value : TmpLastMainPrice = TmpTotalMainPrice
                        ' Pending is displayed as an absolute value, but TmpLastMainPrice keeps
                        ' its sign for the next row and for the Amount cell.
                        If TmpLastMainPrice < 0 Then VchItemRefRecord(cntColumn) = FormatNumber(TmpLastMainPrice * -1, 2) : cntColumn = cntColumn + 1 Else VchItemRefRecord(cntColumn) = FormatNumber(TmpLastMainPrice, 2) : cntColumn = cntColumn + 1
                        ' The average rate is the total order amount divided by the total ordered
                        ' main quantity. For example, 5000 / 100 gives 50.00. The cell is left
                        ' empty when tlmqty1 is null.
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = If(IsDBNull(rsTmpReg.Fields("tlmqty1").Value), "", FormatNumber(TmpTotalAmt / rsTmpReg.Fields("tlmqty1").Value, 2)) : cntColumn = cntColumn + 1
                        If Not IsDBNull(rsTmpReg.Fields("aunit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("aunit").Value
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        If rsTmpReg.Fields("aqty1").Value < 0 Then
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("aqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("aqty1").Value * -1), 2)
                            cntColumn = cntColumn + 1
                        Else
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("aqty1").Value), 2)
                            cntColumn = cntColumn + 1
                        End If
                        ' The alternate group repeats the main-group steps: ordered total, sign
                        ' write-back, running balance, absolute display and rate.
                        If IsDBNull(rsTmpReg.Fields("tlaqty1").Value) Then TmpTotalAltQty = 0 Else TmpTotalAltQty = rsTmpReg.Fields("tlaqty1").Value
                        rsTmpReg.Fields("aqty1").Value = rsTmpReg.Fields("aqty1").Value * -1
                        If TmpAltQty1 = 0 Then TmpLastAltPrice = TmpTotalAltQty + rsTmpReg.Fields("aqty1").Value : TmpAltQty1 = 1 Else TmpTotalAltPrice = TmpLastAltPrice + rsTmpReg.Fields("aqty1").Value : TmpLastAltPrice = TmpTotalAltPrice
                        If TmpLastAltPrice < 0 Then VchItemRefRecord(cntColumn) = FormatNumber(TmpLastAltPrice * -1, 2) : cntColumn = cntColumn + 1 Else VchItemRefRecord(cntColumn) = FormatNumber(TmpLastAltPrice, 2) : cntColumn = cntColumn + 1
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = If(IsDBNull(rsTmpReg.Fields("tlaqty1").Value), "", FormatNumber(TmpTotalAmt / rsTmpReg.Fields("tlaqty1").Value, 2)) : cntColumn = cntColumn + 1
                        If Not IsDBNull(rsTmpReg.Fields("sunit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("sunit").Value
                        cntColumn = cntColumn + 1
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        If rsTmpReg.Fields("sqty1").Value < 0 Then
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("sqty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("sqty1").Value * -1), 2)
                            cntColumn = cntColumn + 1
                        Else
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("sqty1").Value), 2)
                            cntColumn = cntColumn + 1
                        End If
                        ' The sub group follows the same steps, with its own flag so that its
                        ' balance starts from tlsqty1.
                        If IsDBNull(rsTmpReg.Fields("tlsqty1").Value) Then TmpTotalSubQty = 0 Else TmpTotalSubQty = rsTmpReg.Fields("tlsqty1").Value
                        rsTmpReg.Fields("sqty1").Value = rsTmpReg.Fields("sqty1").Value * -1
                        If TmpSubQty1 = 0 Then TmpLastSubPrice = TmpTotalSubQty + rsTmpReg.Fields("sqty1").Value : TmpSubQty1 = 1 Else TmpTotalSubPrice = TmpLastSubPrice + rsTmpReg.Fields("sqty1").Value : TmpLastSubPrice = TmpTotalSubPrice
                        If TmpLastSubPrice < 0 Then VchItemRefRecord(cntColumn) = FormatNumber(TmpLastSubPrice * -1, 2) : cntColumn = cntColumn + 1 Else VchItemRefRecord(cntColumn) = FormatNumber(TmpLastSubPrice, 2) : cntColumn = cntColumn + 1
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = If(IsDBNull(rsTmpReg.Fields("tlsqty1").Value), "", FormatNumber(TmpTotalAmt / rsTmpReg.Fields("tlsqty1").Value, 2)) : cntColumn = cntColumn + 1
                        If ReportFilters(7) = "Y" Then
                            ' In "All" mode the Amount is the main-unit rate times the signed main
                            ' pending balance. For example, 50 × 70 gives 3500.00. When tlmqty1 is
                            ' null the cell is empty and the footer adds 0.
                            VchItemRefRecord(cntColumn) = If(IsDBNull(rsTmpReg.Fields("tlmqty1").Value), "", FormatNumber((TmpTotalAmt / rsTmpReg.Fields("tlmqty1").Value) * TmpLastMainPrice, 2)) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + If(IsDBNull(rsTmpReg.Fields("tlmqty1").Value), 0, CDbl((TmpTotalAmt / rsTmpReg.Fields("tlmqty1").Value) * TmpLastMainPrice)), 2)
                            cntColumn = cntColumn + 1
                        End If
                    Else
                        If Not IsDBNull(rsTmpReg.Fields("unit").Value) Then VchItemRefRecord(cntColumn) = rsTmpReg.Fields("unit").Value
                        cntColumn = cntColumn + 1
                        ' This blank fills the Ord. Qty cell, and the adjusted quantity goes into
                        ' Adj. Qty.
                        VchItemRefRecord(cntColumn) = "" : cntColumn = cntColumn + 1 '' for qty adjustment 
                        If rsTmpReg.Fields("qty1").Value < 0 Then
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("qty1").Value * -1, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("qty1").Value * -1), 2)
                            cntColumn = cntColumn + 1
                        Else
                            VchItemRefRecord(cntColumn) = FormatNumber(rsTmpReg.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + CDbl(rsTmpReg.Fields("qty1").Value), 2)
                            cntColumn = cntColumn + 1
                        End If
                        ' The ordered total in the selected unit, or 0 when there were no order
                        ' rows. The balance starts from it.
                        If IsDBNull(rsTmpReg.Fields("tlqty1").Value) Then TmpTotalQty = 0 Else TmpTotalQty = rsTmpReg.Fields("tlqty1").Value
                        ' Restores the raw signed method 2 sum in qty1 before it is added to the
                        ' balance.
                        rsTmpReg.Fields("qty1").Value = rsTmpReg.Fields("qty1").Value * -1
                        ' TmpQty1 switches to 1 after the first adjustment row. Every later row
                        ' continues from the balance TmpLastPrice already holds.
                        If TmpQty1 = 0 Then TmpLastPrice = TmpTotalQty + rsTmpReg.Fields("qty1").Value : TmpQty1 = 1 Else TmpTotalPrice = TmpLastPrice + rsTmpReg.Fields("qty1").Value : TmpLastPrice = TmpTotalPrice
                        If TmpLastPrice < 0 Then VchItemRefRecord(cntColumn) = FormatNumber(TmpLastPrice * -1, 2) : cntColumn = cntColumn + 1 Else VchItemRefRecord(cntColumn) = FormatNumber(TmpLastPrice, 2) : cntColumn = cntColumn + 1
                        ' The rate is the total order amount over the total ordered quantity in
                        ' the selected unit. It is empty when tlqty1 is null.
                        If ReportFilters(7) = "Y" Then VchItemRefRecord(cntColumn) = If(IsDBNull(rsTmpReg.Fields("tlqty1").Value), "", FormatNumber(TmpTotalAmt / rsTmpReg.Fields("tlqty1").Value, 2)) : cntColumn = cntColumn + 1
                        If ReportFilters(7) = "Y" Then
                            ' The Amount is the rate times the signed pending balance, and it is
                            ' added to the footer slot at the same index. A null tlqty1 adds 0.
                            VchItemRefRecord(cntColumn) = If(IsDBNull(rsTmpReg.Fields("tlqty1").Value), "", FormatNumber((TmpTotalAmt / rsTmpReg.Fields("tlqty1").Value) * TmpLastPrice, 2)) : If Len(Trim(Throw_Total_Footer(cntColumn))) = 0 Then Throw_Total_Footer(cntColumn) = 0
                            Throw_Total_Footer(cntColumn) = FormatNumber(CDbl(Throw_Total_Footer(cntColumn)) + If(IsDBNull(rsTmpReg.Fields("tlqty1").Value), 0, CDbl((TmpTotalAmt / rsTmpReg.Fields("tlqty1").Value) * TmpLastPrice)), 2)
                            cntColumn = cntColumn + 1
                        End If
                    End If
                    Dim ItemList As ListViewItem
                    ItemList = New ListViewItem(VchItemRefRecord)
                    ItemList.Tag = rsTmpReg.Fields("vchcode").Value & ";" & rsTmpReg.Fields("series").Value & ";" & rsTmpReg.Fields("vchtype").Value & ";"
                    MastList.Items.Add(ItemList)
                End If
                ' Moves to the next record. The balance variables are not reset between rows, so
                ' the pending figure carries across every adjustment row in the result.
                rsTmpReg.MoveNext()
            Loop
            ' Closes the recordset after the last row or after an abort.
            rsTmpReg.Close()
        End If
        ' Applied on both paths, so the list shows in detail view with grid lines and whole-row
        ' selection even when the rebuild was skipped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Always run last, on both paths: it sets both global flags to True, hides the progress
        ' bar and lets pending UI messages be processed.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
