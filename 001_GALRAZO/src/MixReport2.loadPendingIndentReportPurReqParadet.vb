' Builds the pending purchase requisition detail report in a ListView. It adds columns according
' to the unit and price filters, composes one SQL text from the ReportFilters values, runs it
' through QueryExecutor and turns each kept record into a list row. The SQL is a UNION ALL of a
' method 1 select and a method 2 select, and each carries correlated subqueries that total
' quantities and amount per reference and parameter set. The record loop fills the array ile cell
' by cell with a running index k, keeps footer totals in Throw_Total_Footer under that same index,
' and carries voucher, item and price values from one record to the next.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions
Imports System.Management
Imports VariantType = Microsoft.VisualBasic.VariantType
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 MC name, 1 item name, 2 bin name, 3 series name or
    ''' "--All Series--", 4 and 5 the from and to dates (passed through CDate), 6 the master1 column
    ''' used for party and item names, 7 the unit mode "All", "Main", "Alternate" or "Sub", 8 "Y" to
    ''' show prices and amounts, and 9 to 13 the five parameter names. ReportReload and
    ''' Throw_Total_Footer are changed here. Throw_Total_Footer needs a slot for every column index
    ''' the chosen layout can reach, which is 20 for the widest layout.
    ''' </summary>
    Public Sub loadPendingIndentReportPurReqParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Receives the item-group configuration of the selected item, loaded once the columns are
        ' cleared. Only its ParameterConfigType is read in this method.
        Dim C As MasterConfig.udtMasterItemGrp
        '*******************For Refresh***********************
        If RefreshReport.Checked = True And ReportReload = True Then
            ' AppGlobals.tmpentercnt is set only on this path. It is not read in this method.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar and the other queued window messages be
            ' processed before the method returns.
            Application.DoEvents()
        Else
            ReportReload = True
            '*******************For Refresh***********************
            LableHading.Text = "Pending Purchase Req. Report - Details"
            ' Both items and columns are cleared because the column set depends on the unit and
            ' price filters and can differ from the last run. Rows from an earlier run would not
            ' line up with new headers.
            MastList.Items.Clear()
            MastList.Columns.Clear()

            ' Repaints the emptied list before the slower query work starts.
            MastList.Refresh()

            Dim vcode1, k1 As Long
            Dim aa As ADODB.Recordset
            Dim ile() As String

            Dim tmpCode As Long
            Dim k As Integer
            Dim ParameterCode As Integer
            Dim ParaGrpCode As Long

            Dim Cond1, str1 As String

            Call EmptyLabelList(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call EmptyLabelList(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The item name is turned into its code (master type 6), then into its parameter group
            ' code, and that group's configuration is loaded into C.
            C = MC.LoadItemGrpMaster(BACK.MasterCode2ParGrpCode(BACK.MasterName2Code(ReportFilters(1), 6, 0)))
            ' The first five columns are fixed. The record loop writes cells by a running index,
            ' so the order in which columns are added here must match the order in which it fills
            ' ile.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)

            ' In "All" mode each of the main, alternate and sub units gets a unit column, an
            ' ordered-quantity column and, when prices are on, a price column. Every other mode
            ' gets one unit group. With prices on, "All" yields 5 + 9 + 6 + 1 = 21 columns and
            ' without them 5 + 6 + 3 = 14. A single unit gives 11 columns with prices and 8
            ' without.
            If ReportFilters(7) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 150, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty.", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The adjustment columns receive negated negative quantities. Each one has its own
            ' price column when prices are shown, and the loop writes the same number of cells in
            ' its adjustment section.
            If ReportFilters(7) = "All" Then
                MastList.Columns.Add("Adj Main Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Adj Alt. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Adj Sub. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Adj Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(8) = "Y" Then
                    MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                End If
            End If

            ' When prices are on, a single Amount column closes the row in every unit mode. It is
            ' always the last cell the loop writes.
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            ' Echoes the unit mode and the five parameter filters. Slots 9 to 13 are turned into
            ' display names by BACK.MasterParameterCode2Name.
            Lbl_Header2.Text = "Unit : " & ReportFilters(7) & "Para 1 : " & BACK.MasterParameterCode2Name(ReportFilters(9)) & ",Para 2 : " & BACK.MasterParameterCode2Name(ReportFilters(10)) & ",Para 3 : " & BACK.MasterParameterCode2Name(ReportFilters(11)) & ",Para 4 : " & BACK.MasterParameterCode2Name(ReportFilters(12)) & ",Para 5 : " & BACK.MasterParameterCode2Name(ReportFilters(13))
            ' Item and MC headers show the filter text exactly as it was passed in.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(0)
            ' The bin header appears only when bins are enabled in the inventory settings. The
            ' query filters by the bin code in either case.
            If InventorySettings.EnableBin Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(2)
            End If

            ' ile is sized once to 41 slots (indices 0 to 40) and reused for every record. The
            ' widest layout writes indices 0 to 20.
            ReDim ile(40)
            ' k1 and vcode1 hold codes from the last kept record. Starting at -1 makes the first
            ' record count as a new voucher and a new item, unless its own code is -1.
            k1 = -1
            vcode1 = -1
            Cond1 = ""
            ' First select of the UNION ALL. Alongside the voucher fields it pulls the bin, MC,
            ' series, party and item names through scalar subqueries. Party and item names come
            ' from the master1 column named in ReportFilters(6), and QuotePendingReqColumn
            ' brackets that name so it stays a single identifier.
            str1 = "select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,para1,para2,para3,para4,para5,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & QuotePendingReqColumn(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuotePendingReqColumn(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            ' Each quantity subquery is correlated on item, refcode and all five parameters, and
            ' limited to the chosen MC, bin, item, date range, vchtype 31, rectype 38 and method
            ' 1. Every grouped row with the same refcode and parameters therefore gets the same
            ' total. For example, if two such rows carry Mainqty 10 and -4, both show mqty1 = 6.
            If ReportFilters(7) = "All" Then

                str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "

                ' The date bounds are inclusive on both ends. They are built by GetSQLDate from
                ' filters 4 and 5, and the outer WHERE repeats the same range.
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                ' Unit names come from the item's master1 row (master type 6). Its v1 value is
                ' looked up as a master1 code to give the main unit name.
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 ) as mqty1," & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "

                ' The alternate quantity is the same correlated total taken over AltQty and
                ' aliased aqty1.
                str1 = str1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                ' The alternate unit name is found through the item's v4 value.
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1," & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "

                ' The sub quantity totals SubQty and is aliased sqty1.
                str1 = str1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                ' The sub unit name is found through the item's v8 value. No comma follows it,
                ' because the amount subquery supplies its own leading comma.
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1," & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(7) = "Main" Then


                ' Single-unit modes alias their quantity and unit as qty1 and unit. This lets the
                ' record loop read one pair of field names whatever unit is chosen.
                str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "

                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                ' "Main" uses v1 for the unit name, just as the main group of "All" mode does.
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1," & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Alternate" Then
                ' "Alternate" totals AltQty under the qty1 alias.
                str1 = str1 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                ' "Alternate" reads the unit name through v4.
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1," & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Sub" Then
                ' "Sub" totals SubQty under the qty1 alias.
                str1 = str1 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=1 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                ' "Sub" reads the unit name through v8.
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1," & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If
            ' The amount subquery uses the same correlation and filters as the quantities and is
            ' aliased amt. It feeds both the price (amt divided by quantity) and the Amount
            ' column.
            str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 "

            str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
            ' Matching all five parameters keeps each parameter combination's totals apart. Rows
            ' that differ only in para3, for example, are summed separately.
            str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"


            ' Outer filter of the first branch: method 1 rows of vchtype 31 and rectype 38 for the
            ' chosen bin, MC and item. Each name is turned into its code with the master type that
            ' matches its filter.
            str1 = str1 & "  from vchitemref where vchtype in(31) and method=1 and Bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & "  and mccode = " & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & " and rectype = " & 38 & " "
            ' Restricts the listed rows to the same inclusive date range the subqueries use, so a
            ' row's totals are drawn from the period it falls in.
            str1 = str1 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
            '********* Only For Selected Series**********************
            If ReportFilters(3) = "--All Series--" Then
                ' "--All Series--" adds no condition.
                str1 = str1 & ""
            Else
                ' A named series is turned into its code (lookup type 12). The rows are then
                ' limited to vouchers whose tran1 record has that series code.
                str1 = str1 & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & BACK.MasterSeriesName2Code(ReportFilters(3), 12) & ")  "
            End If
            '******** Only For Selected Series**********************

            'Paramater Seels
            If C.ParameterConfigType = 0 Then
                If ReportFilters(9) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(9), 1, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para1 = '" & ReportFilters(9) & "'"
                    Else
                        Cond1 = Cond1 & " and para1 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(10), 2, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para2 = '" & ReportFilters(10) & "'"
                    Else
                        Cond1 = Cond1 & " and para2 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(11), 3, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para3 = '" & ReportFilters(11) & "'"
                    Else
                        Cond1 = Cond1 & " and para3 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(12), 4, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para4 = '" & ReportFilters(12) & "'"
                    Else
                        Cond1 = Cond1 & " and para4 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(13), 5, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para5 = '" & ReportFilters(13) & "'"
                    Else
                        Cond1 = Cond1 & " and para5 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
            Else
                ParaGrpCode = BACK.MasterCode2ParGrpCode(BACK.MasterName2Code(ReportFilters(1), 6, 0))
                If ReportFilters(9) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(9), 1, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para1 = '" & ReportFilters(9) & "'"
                    Else
                        Cond1 = Cond1 & " and para1 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(10), 2, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para2 = '" & ReportFilters(10) & "'"
                    Else
                        Cond1 = Cond1 & " and para2 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(11), 3, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para3 = '" & ReportFilters(11) & "'"
                    Else
                        Cond1 = Cond1 & " and para3 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(12), 4, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para4 = '" & ReportFilters(12) & "'"
                    Else
                        Cond1 = Cond1 & " and para4 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(13), 5, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para5 = '" & ReportFilters(13) & "'"
                    Else
                        Cond1 = Cond1 & " and para5 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
            End If
            'Paramater Seels
            str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5"
            ' UNION ALL keeps both result sets as they are. The branches filter on method 1 and
            ' method 2, so any one vchitemref row can meet only one of them.
            str1 = str1 & " union all "
            ' The second select repeats the first one's column list, so the two branches line up
            ' by position as UNION ALL requires.
            str1 = str1 & " select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,para1,para2,para3,para4,para5,(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname,mccode,(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname,partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select " & QuotePendingReqColumn(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.partycode) as pname,(select " & QuotePendingReqColumn(CStr(ReportFilters(6))) & " from master1 as m where m.code=vchitemref.itemcode)as Iname,"

            ' In this branch the quantity subqueries total method 2 rows. They limit ip.vchtype
            ' only to non-zero values, not to 31.
            If ReportFilters(7) = "All" Then

                str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "

                ' Same inclusive date range as the outer rows of this branch.
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5 ) as mqty1," & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as munit, "
                ' The alternate total for method 2 rows, aliased aqty1 to match the first branch.
                str1 = str1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as aqty1," & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as aunit, "
                ' The sub total for method 2 rows, aliased sqty1.
                str1 = str1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as sqty1," & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as sunit "
            ElseIf ReportFilters(7) = "Main" Then
                ' In the "Main" mode of this branch, the method 2 total goes under qty1 and the
                ' unit name comes through v1.
                str1 = str1 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2"
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1," & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Alternate" Then
                ' In the "Alternate" mode of this branch, the total goes under qty1 and the unit
                ' name comes through v4.
                str1 = str1 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2 "
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1," & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            ElseIf ReportFilters(7) = "Sub" Then
                ' In the "Sub" mode of this branch, the total goes under qty1 and the unit name
                ' comes through v8.
                str1 = str1 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0 and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & "   and ip.refcode=vchitemref.refcode and ip.method=2"
                str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
                str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as qty1," & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode and m.mastertype=6))as unit "
            End If

            str1 = str1 & ",(select sum(amount) from vchitemref as ip where ip.vchtype in(31) and ip.rectype = " & 38 & " and ip.itemcode=vchitemref.itemcode and ip.mccode=" & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and ip.vchtype<>0   and ip.bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & " and ip.refcode=vchitemref.refcode and ip.method=1 "

            str1 = str1 & "  and ip.dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and ip.dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "
            str1 = str1 & "  and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5) as amt"


            ' Outer filter of the second branch: method 2 rows of rectype 38 for the chosen bin,
            ' MC and item. The outer rows have no vchtype limit.
            str1 = str1 & "  from vchitemref where method=2 and Bincode = " & BACK.MasterName2Code(ReportFilters(2), 130, 0) & "  and mccode = " & BACK.MasterName2Code(ReportFilters(0), 11, 0) & " and itemcode = " & BACK.MasterName2Code(ReportFilters(1), 6, 0) & " and rectype = " & 38 & " "
            ' The date range matches the first branch, so both halves of the report cover the same
            ' period.
            str1 = str1 & "  and dated>=" & GetSQLDate(CDate(ReportFilters(4)), 0, False) & " and dated<=" & GetSQLDate(CDate(ReportFilters(5)), 0, False) & "  "

            If C.ParameterConfigType = 0 Then
                If ReportFilters(9) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(9), 1, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para1 = '" & ReportFilters(9) & "'"
                    Else
                        Cond1 = Cond1 & " and para1 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(10), 2, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para2 = '" & ReportFilters(10) & "'"
                    Else
                        Cond1 = Cond1 & " and para2 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(11), 3, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para3 = '" & ReportFilters(11) & "'"
                    Else
                        Cond1 = Cond1 & " and para3 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(12), 4, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para4 = '" & ReportFilters(12) & "'"
                    Else
                        Cond1 = Cond1 & " and para4 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(13), 5, 0, -1)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para5 = '" & ReportFilters(13) & "'"
                    Else
                        Cond1 = Cond1 & " and para5 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
            Else
                ParaGrpCode = BACK.MasterCode2ParGrpCode(BACK.MasterName2Code(ReportFilters(1), 6, 0))
                If ReportFilters(9) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(9), 1, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para1 = '" & ReportFilters(9) & "'"
                    Else
                        Cond1 = Cond1 & " and para1 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(10) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(10), 2, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para2 = '" & ReportFilters(10) & "'"
                    Else
                        Cond1 = Cond1 & " and para2 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(11), 3, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para3 = '" & ReportFilters(11) & "'"
                    Else
                        Cond1 = Cond1 & " and para3 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(12), 4, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para4 = '" & ReportFilters(12) & "'"
                    Else
                        Cond1 = Cond1 & " and para4 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    ParameterCode = BACK.MasterParaName2Code(ReportFilters(13), 5, 0, ParaGrpCode)
                    If ParameterCode = 0 Then
                        Cond1 = Cond1 & " and para5 = '" & ReportFilters(13) & "'"
                    Else
                        Cond1 = Cond1 & " and para5 = '@#@#@#" & ParameterCode & "'"
                    End If
                End If
            End If
            'Paramater Seels
            If ReportFilters(3) = "--All Series--" Then
                ' As in the first branch, "--All Series--" adds nothing.
                str1 = str1 & ""
            Else
                ' The series restriction is repeated because a WHERE clause in one branch of a
                ' UNION ALL does not apply to the other.
                str1 = str1 & " and vchcode in (select vchcode from tran1 as t where t.seriescode = " & BACK.MasterSeriesName2Code(ReportFilters(3), 12) & ")  "
            End If
            '******** Only For Selected Series**********************

            str1 = str1 & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5"


            aa = New ADODB.Recordset
            ' The whole UNION ALL text is run in one call. aa is then walked forward with
            ' MoveNext, and its RecordCount drives the progress bar.
            aa = QueryExecutor.RunSqlQueryReturn(str1, 1)


            Dim i As Integer
            ' i counts records read, starting at 1, so the bar reaches 100 on the last record.
            i = 1
            ' op1, op and op2 hold the last computed price for the main (or single), alternate and
            ' sub units. They persist across records, so a record with a negative quantity prices
            ' its adjustment with the value left by an earlier record. Before any price is
            ' computed they are 0.
            Dim op1, op, op2 As Double
            op1 = 0
            op = 0
            op2 = 0
            Do While Not aa.EOF
                ' This flag is checked before each record. Once AppGlobals.reportAbort is True the
                ' loop stops, and rows already added stay in the list.
                If AppGlobals.reportAbort = True Then
                    ' This check lets the loop run only while AppGlobals.reportAbort is False.
                    ' Because the method raises the flag when it finishes, it has to be cleared
                    ' before the next call or no record is listed.
                    Exit Do
                End If
                ' Progress is the share of records read. At record 3 of 12 the bar shows (3 / 12)
                ' * 100 = 25. i advances even for records skipped below, so the bar still reaches
                ' the end.
                PrgressBar.Value = (i / aa.RecordCount) * 100
                i = i + 1

                ile(0) = ""
                ile(1) = ""
                ile(2) = ""
                ile(3) = ""
                ile(4) = ""
                ile(5) = ""
                ile(6) = ""
                ile(7) = ""
                ile(8) = ""
                ile(9) = ""
                ile(10) = ""
                ile(11) = ""
                ile(12) = ""
                ile(13) = ""
                ile(14) = ""
                ile(15) = ""

                ' tmpCode marks records to leave out. A zero quantity sets it to 0, and in "All"
                ' mode any one of the three zeros is enough. For example, mqty1 = 5, aqty1 = 0,
                ' sqty1 = 2 makes no row, and no footer total changes.
                tmpCode = -1
                If ReportFilters(7) = "All" Then
                    If aa.Fields("mqty1").Value = 0 Or aa.Fields("aqty1").Value = 0 Or aa.Fields("sqty1").Value = 0 Then
                        tmpCode = 0
                    End If
                Else
                    ' In single-unit modes only qty1 decides whether a record is skipped.
                    If aa.Fields("qty1").Value = 0 Then
                        tmpCode = 0
                    End If
                End If

                ' k is the column cursor and is reset for every record. It advances after each
                ' cell is written, and footer totals are stored under the same k as the cell they
                ' sum, so a total lines up with its column.
                k = 0

                ' Records kept by the zero test build cells and add a ListViewItem. The others
                ' only move the cursor on.
                If tmpCode <> 0 Then
                    ' The voucher cells (date, due date, number, type) are filled only when the
                    ' record's vchcode differs from vcode1. Otherwise the else branch writes four
                    ' blanks, so later cells still land under the right headers.
                    If vcode1 <> aa.Fields("vchcode").Value Then
                        ' Companies set to DDMMMYY get their date text from GetDateString. Others
                        ' get the fixed dd-MM-yyyy pattern, so day 5 of month 3 starts as 05-03
                        ' followed by the four-digit year.
                        If AppGlobals.Comp_CompanyDateType = DDMMMYY Then
                            ile(k) = GetDateString(aa.Fields("dated").Value)
                        Else
                            ile(k) = Format$(aa.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        k = k + 1
                        If AppGlobals.Comp_CompanyDateType = DDMMMYY Then
                            ' The due date follows the same company date setting as the voucher
                            ' date, so both columns read alike.
                            ile(k) = GetDateString(aa.Fields("duedate").Value)
                        Else
                            ile(k) = Format$(aa.Fields("duedate").Value, "dd-MM-yyyy")
                        End If
                        k = k + 1
                        ' The voucher number is trimmed so padded values do not shift the centred
                        ' column text.
                        ile(k) = Trim(aa.Fields("vchno").Value)
                        k = k + 1
                        ' The numeric vchtype is shown as the short name returned by
                        ' BACK.Vchtype2ShortName.
                        ile(k) = BACK.Vchtype2ShortName(aa.Fields("vchtype").Value)
                        k = k + 1
                        ' The item block writes the name and all the quantity, price and amount
                        ' cells. It runs only when itemcode differs from k1. When it does not run,
                        ' the row holds just the four voucher cells or blanks.
                        If k1 <> aa.Fields("itemcode").Value Then
                            ile(k) = aa.Fields("Iname").Value
                            k = k + 1
                            ' In "All" mode the sign of mqty1 alone sets the layout for all three
                            ' units. Zero or above fills the ordered columns. Below zero leaves
                            ' those quantities blank and writes the negated values in the
                            ' adjustment columns.
                            If ReportFilters(7) = "All" Then
                                If aa.Fields("mqty1").Value >= 0 Then
                                    ' When a unit's quantity is null, its unit, quantity and
                                    ' optional price cells are written as blanks, so the next unit
                                    ' still starts at its own column.
                                    If Not IsDBNull(aa.Fields("mqty1").Value) Then
                                        ile(k) = aa.Fields("munit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("mqty1").Value, 2)
                                        ' A footer slot that is still blank is seeded with 0,
                                        ' because CDbl cannot convert an empty string. The running
                                        ' total is then reformatted. With a slot at 10 and a row
                                        ' quantity of 5, the slot becomes 15 with two decimals.
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("mqty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' Price is amount divided by quantity. amt 600 with
                                            ' mqty1 12 gives 50, which is kept in op1 and written
                                            ' with two decimals. The zero test above keeps mqty1
                                            ' from being 0 at this point.
                                            op1 = aa.Fields("amt").Value / aa.Fields("mqty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("mqty1").Value, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    ' Null handling for the alternate quantity is separate from
                                    ' the main one. A record can show a main quantity and blanks
                                    ' for the alternate unit.
                                    If Not IsDBNull(aa.Fields("aqty1").Value) Then
                                        ile(k) = aa.Fields("aunit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        ' The alternate total builds up in its own footer slot,
                                        ' two or three indices past the main one depending on the
                                        ' price flag.
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("aqty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' The alternate price follows the same rule and is
                                            ' kept in op for negative records later on.
                                            op = aa.Fields("amt").Value / aa.Fields("aqty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("aqty1").Value, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    If Not IsDBNull(aa.Fields("sqty1").Value) Then
                                        ile(k) = aa.Fields("sunit").Value
                                        k = k + 1
                                        ' The sub quantity is written and totalled under its own
                                        ' index, after the alternate group.
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("sqty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' The sub-unit price is kept in op2.
                                            op2 = aa.Fields("amt").Value / aa.Fields("sqty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("sqty1").Value, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If
                                Else
                                    ' With a negative main quantity, only the unit names appear in
                                    ' the ordered section. The quantity and price cells stay blank
                                    ' because the values go to the adjustment columns.
                                    ile(k) = aa.Fields("munit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If

                                    ile(k) = aa.Fields("aunit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                    ile(k) = aa.Fields("sunit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            Else
                                ' Single-unit modes split on qty1 the same way: zero or more goes
                                ' to the ordered columns, and its price is stored in op1.
                                If aa.Fields("qty1").Value >= 0 Then
                                    If Not IsDBNull(aa.Fields("qty1").Value) Then
                                        ile(k) = aa.Fields("unit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("qty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("qty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            op1 = aa.Fields("amt").Value / aa.Fields("qty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("qty1").Value, 2)
                                            k = k + 1
                                        End If
                                    End If
                                Else
                                    ' A negative qty1 shows only the unit name here. Its negated
                                    ' value is written in the adjustment section.
                                    ile(k) = aa.Fields("unit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            End If

                            ' Adjustment section: a negative quantity is negated, shown as a
                            ' positive adjustment, added to its footer total and priced with the
                            ' value held from an earlier record. For mqty1 = -4 the cell shows 4
                            ' with two decimals, and the footer slot grows by 4.
                            If ReportFilters(7) = "All" Then
                                If aa.Fields("mqty1").Value < 0 Then
                                    If Not IsDBNull(aa.Fields("mqty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("mqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("mqty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' op1 is not recomputed for negative records. This is
                                            ' the price from the last record with a non-negative
                                            ' main quantity, or 0 if there has been none.
                                            ile(k) = GetDecimalStringCurrency(op1, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    ' The alternate adjustment is negated and totalled the same
                                    ' way, and priced with op.
                                    If Not IsDBNull(aa.Fields("aqty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("aqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("aqty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = GetDecimalStringCurrency(op, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    ' The sub adjustment is negated and totalled the same way, and
                                    ' priced with op2.
                                    If Not IsDBNull(aa.Fields("sqty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("sqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("sqty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = GetDecimalStringCurrency(op2, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                Else
                                    ' Non-negative records leave every adjustment cell blank. This
                                    ' keeps the Amount cell at the index where its column was
                                    ' added.
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If

                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If

                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            Else
                                ' In single-unit modes the adjustment is qty1 negated, priced with
                                ' op1.
                                If aa.Fields("qty1").Value < 0 Then
                                    If Not IsDBNull(aa.Fields("qty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("qty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("qty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = GetDecimalStringCurrency(op1, 2)
                                            k = k + 1
                                        End If
                                    End If
                                Else
                                    ' A non-negative qty1 leaves the one adjustment cell, and its
                                    ' price cell, blank.
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            End If

                            ' Amount cell: for a negative quantity it is the held price times the
                            ' negated quantity, otherwise the amt field. With op1 = 50 and mqty1 =
                            ' -3 the cell is 150. With mqty1 = 8 and amt 400 it is 400. Both kinds
                            ' of value add to the same footer slot.
                            If ReportFilters(8) = "Y" Then
                                If ReportFilters(7) = "All" Then
                                    If aa.Fields("mqty1").Value < 0 Then
                                        ile(k) = GetDecimalStringCurrency(op1 * (aa.Fields("mqty1").Value * (-1)), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(op1 * (aa.Fields("mqty1").Value * (-1))), 2)
                                        k = k + 1
                                    Else
                                        ' For non-negative quantities the SQL total is used as it
                                        ' is, with no price multiplication.
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("amt").Value), 2)
                                        k = k + 1
                                    End If
                                Else
                                    ' Single-unit modes apply the same amount rule using qty1 and
                                    ' op1.
                                    If aa.Fields("qty1").Value < 0 Then
                                        ile(k) = GetDecimalStringCurrency(op1 * (aa.Fields("qty1").Value * (-1)), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(op1 * (aa.Fields("qty1").Value * (-1))), 2)
                                        k = k + 1
                                    Else
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("amt").Value), 2)
                                        k = k + 1
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Same voucher as the last kept record: the four voucher cells are left
                        ' blank, so the later lines of one voucher show its date, number and type
                        ' only once.
                        ile(k) = ""
                        k = k + 1
                        ile(k) = ""
                        k = k + 1
                        ile(k) = ""
                        k = k + 1
                        ile(k) = ""
                        k = k + 1

                        ' From here the item, ordered, adjustment and amount logic of the
                        ' new-voucher branch repeats, with k already at 4 as it is there. A layout
                        ' change has to be made in both copies.
                        If k1 <> aa.Fields("itemcode").Value Then
                            ile(k) = aa.Fields("iname").Value
                            k = k + 1
                            If ReportFilters(7) = "All" Then
                                ' The sign of mqty1 again chooses between the ordered and
                                ' adjustment layouts for all three units.
                                If aa.Fields("mqty1").Value >= 0 Then
                                    If Not IsDBNull(aa.Fields("mqty1").Value) Then
                                        ile(k) = aa.Fields("munit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("mqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("mqty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' Same price rule as the new-voucher branch. The op1
                                            ' stored here carries over to later negative records.
                                            op1 = aa.Fields("amt").Value / aa.Fields("mqty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("mqty1").Value, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    ' Alternate ordered quantity and price, the same as in the
                                    ' new-voucher branch.
                                    If Not IsDBNull(aa.Fields("aqty1").Value) Then
                                        ile(k) = aa.Fields("aunit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("aqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("aqty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            op = aa.Fields("amt").Value / aa.Fields("aqty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("aqty1").Value, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    ' Sub ordered quantity and price, stored in op2.
                                    If Not IsDBNull(aa.Fields("sqty1").Value) Then
                                        ile(k) = aa.Fields("sunit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("sqty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("sqty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            op2 = aa.Fields("amt").Value / aa.Fields("sqty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("sqty1").Value, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If
                                Else
                                    ' A negative main quantity again shows only unit names in the
                                    ' ordered section.
                                    ile(k) = aa.Fields("munit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If

                                    ile(k) = aa.Fields("aunit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                    ile(k) = aa.Fields("sunit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            Else
                                ' In single-unit modes a non-negative qty1 fills the ordered cells
                                ' here too.
                                If aa.Fields("qty1").Value >= 0 Then
                                    If Not IsDBNull(aa.Fields("qty1").Value) Then
                                        ile(k) = aa.Fields("unit").Value
                                        k = k + 1
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("qty1").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("qty1").Value), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            op1 = aa.Fields("amt").Value / aa.Fields("qty1").Value
                                            ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value / aa.Fields("qty1").Value, 2)
                                            k = k + 1
                                        End If
                                    End If
                                Else
                                    ' A negative qty1 shows only the unit name in the ordered
                                    ' section.
                                    ile(k) = aa.Fields("unit").Value
                                    k = k + 1
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            End If

                            If ReportFilters(7) = "All" Then
                                If aa.Fields("mqty1").Value < 0 Then
                                    If Not IsDBNull(aa.Fields("mqty1").Value) Then
                                        ' Negated quantity for the adjustment column: -2.5 is
                                        ' shown and totalled as 2.5.
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("mqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("mqty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = GetDecimalStringCurrency(op1, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    If Not IsDBNull(aa.Fields("aqty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("aqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("aqty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' The alternate adjustment price comes from op, the
                                            ' value left by an earlier record.
                                            ile(k) = GetDecimalStringCurrency(op, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                    If Not IsDBNull(aa.Fields("sqty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("sqty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("sqty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ' The sub adjustment price comes from op2.
                                            ile(k) = GetDecimalStringCurrency(op2, 2)
                                            k = k + 1
                                        End If
                                    Else
                                        ile(k) = ""
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = ""
                                            k = k + 1
                                        End If
                                    End If

                                Else
                                    ' Non-negative records fill the adjustment cells with blanks
                                    ' so the Amount cell stays aligned.
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If

                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If

                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            Else
                                ' Single-unit adjustment in the repeated branch, negated and
                                ' priced with op1.
                                If aa.Fields("qty1").Value < 0 Then
                                    If Not IsDBNull(aa.Fields("qty1").Value) Then
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("qty1").Value * (-1), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("qty1").Value * (-1)), 2)
                                        k = k + 1
                                        If ReportFilters(8) = "Y" Then
                                            ile(k) = GetDecimalStringCurrency(op1, 2)
                                            k = k + 1
                                        End If
                                    End If
                                Else
                                    ile(k) = ""
                                    k = k + 1
                                    If ReportFilters(8) = "Y" Then
                                        ile(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            End If

                            If ReportFilters(8) = "Y" Then
                                If ReportFilters(7) = "All" Then
                                    ' Amount for "All" mode in the repeated branch: held price
                                    ' times negated quantity, or amt otherwise.
                                    If aa.Fields("mqty1").Value < 0 Then
                                        ile(k) = GetDecimalStringCurrency(op1 * (aa.Fields("mqty1").Value * (-1)), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(op1 * (aa.Fields("mqty1").Value * (-1))), 2)
                                        k = k + 1
                                    Else
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("amt").Value), 2)
                                        k = k + 1
                                    End If
                                Else
                                    ' Single-unit amount in the repeated branch, using op1 and
                                    ' qty1.
                                    If aa.Fields("qty1").Value < 0 Then
                                        ile(k) = GetDecimalStringCurrency(op1 * (aa.Fields("qty1").Value * (-1)), 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(op1 * (aa.Fields("qty1").Value * (-1))), 2)
                                    Else
                                        ile(k) = GetDecimalStringCurrency(aa.Fields("amt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then
                                            Throw_Total_Footer(k) = 0
                                        End If
                                        Throw_Total_Footer(k) = GetDecimalStringCurrency(CDbl(Throw_Total_Footer(k)) + CDbl(aa.Fields("amt").Value), 2)
                                        k = k + 1
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' After each kept record vcode1 takes the refcode field and k1 the partycode
                    ' field. The next record compares its vchcode with vcode1 and its itemcode
                    ' with k1.
                    vcode1 = aa.Fields("refcode").Value
                    k1 = aa.Fields("partycode").Value

                    ' The ListViewItem takes ile(0) as its text and the remaining entries as
                    ' subitems, so the array order is the column order built at the top.
                    Dim LvItem As New ListViewItem(ile)

                    ' Tag carries vchcode, series code and vchtype joined by semicolons with a
                    ' trailing semicolon, for example 120;3;31;.
                    LvItem.Tag = aa.Fields("vchcode").Value & ";" & aa.Fields("series").Value & ";" & aa.Fields("vchtype").Value & ";"

                    ' Items are added one at a time, in the query's record order.
                    MastList.Items.Add(LvItem)
                End If
                ' MoveNext sits outside the tmpCode test, so skipped records still advance the
                ' cursor. Without it the loop would never reach EOF.
                aa.MoveNext()
            Loop
        End If

        ' Both the refresh path and the build path end here, so the list is put in detail view
        ' with grid lines and whole-row selection either way.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The abort flag is raised again on every exit. A later call must have it cleared before
        ' its loop lists any record.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the hidden progress bar and the finished list repaint before control returns.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Turns a column name into a bracketed SQL Server identifier. Each ] is doubled so the name
    ''' cannot close the bracket early, which turns Short Name into [Short Name] and a]b into
    ''' [a]]b]. The party and item name subqueries of both branches of the report query use it.
    ''' </summary>
    Private Shared Function QuotePendingReqColumn(ByVal columnName As String) As String
        Return "[" & columnName.Replace("]", "]]") & "]"
    End Function

End Class
