' Builds the Work Order Statement Details list for one item. Each grouped line of type
' RecordType.JobWorkChalan with Method 1 becomes a parent row, showing its summed quantity under
' Generated or Consumed according to v6. Below it come the Method 2 lines that share its refcode,
' each showing its signed sum under Adj. and a running pending balance. ReportFilters(5) and
' InventorySettings choose the unit groups, and that one choice governs the columns, both SQL
' projections and both row-filling loops. Totals collect in Throw_Total_Footer by column position,
' while ReportReload, RefreshReport and AppGlobals.reportAbort decide whether the list is rebuilt
' or the rows are read.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Drawing.Color
Imports ADODB
Partial Public Class MixReport

    '=====================WORK ORDER STATEMENT DETALE====================

    Public Sub loadWorkOrderStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                                              ByRef MastList As ListView, _
                                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                              ByRef SelectedMaster() As String, _
                                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Row counter for the progress bar; the first record reads it as 1. It is a local Long,
        ' separate from AppGlobals.tmpentercnt, which this method only ever sets to True.
        Dim tmpentercnt As Long
        ' Compared with AppGlobals.Comp_CompanyDateType for the header, the parent rows and the
        ' child rows, so every date in the report goes through either DateConvert or the plain
        ' dd-MM-yyyy format, never a mix.
        Const DateTypeEng As String = CompanyDateTypeAD
        ' Used to turn the item name in ReportFilters(0) into the item code inside every WHERE
        ' fragment, and to map each row's vchtype code to the short name shown in the Vch. Type
        ' column.
        Dim masterso As GALRAZO.MasterService = AppGlobals.MasterData
        '======================================Creating Columns================================================

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages, including the hidden progress bar, be processed before
            ' control reaches the shared tail at the end of the method.
            Application.DoEvents()
        Else
            ReportReload = True
            ' Both the heading and the list are reset before anything is queried. A failure in the
            ' queries below therefore leaves an empty list under the new heading, not the previous
            ' report.
            LableHading.Text = "Work Order Statement Details"
            ' Columns are cleared along with items because the column set depends on filters and
            ' settings that can differ between runs. Stale columns would no longer line up with
            ' the arr positions filled below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()


            ' Throw_Total_Footer is handed to clearlbls before any totals are added. The
            ' accumulation below only starts a slot at zero when the trimmed slot is blank, so any
            ' text a slot still holds at this point becomes its starting total.
            Call clearlbls(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call clearlbls(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The column order must match the order in which arr is filled for every row: Date,
            ' Ref. No., optional Tracking. No., W.O. No., Vch. Type, then the quantity groups.
            ' Throw_Total_Footer uses the same positions.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' ReportFilters(9) = "Y" adds a column filled from field t1. It shifts every later
            ' column by one, which is why both row loops test the same filter before writing t1.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Tracking. No.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("W.O. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)

            ' "All" lays out three five-column groups (unit name, Generated, Consumed, Adj.,
            ' Pending) for the main, alternate and sub units. That gives 4 leading columns plus
            ' 15, or 20 columns in all with tracking.
            If ReportFilters(5) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                ' The sub group starts at position 14 without tracking and 15 with it. The row
                ' code reaches those positions by advancing i by five per group.
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Both" Then

                ' In "Both", each enabled setting adds a main-unit group followed by its own unit
                ' group. With AltUnit and SubUnit both on, the layout is Main, Alt, Main, Sub: 20
                ' quantity columns, with the main unit shown twice. With neither setting on, no
                ' quantity columns are added.
                If InventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
                If InventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
            Else


                ' Any other ReportFilters(5) value gets one group. The Main, Alternate and Sub
                ' query layouts all feed it through the aliases qty and unit.
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            End If

            '===============================Heading of Report========================================

            Call Showfilters("WorkOrderStatementdet", MastList)


            If AppGlobals.Comp_CompanyDateType = DateTypeEng Then
                ' The period shown comes from ReportFilters(2) and (3), the same bounds that the
                ' WHERE clauses below apply through FromDateEng.
                Lbl_Header2.Text = "Date From : " & DateConvert(CDate(ReportFilters(2))) & " To : " & DateConvert(CDate(ReportFilters(3)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            ' The item name is shown as typed. The queries only use it after MasterName2Code
            ' converts it to an item code.
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)

            '========================================================================================================

            Dim rs As Recordset
            Dim TrnCode As Long
            Dim dt1 As Date


            Dim qty1 As String
            Dim str As String
            Dim asstr As String
            ' ReportFilters(6) = "Due" filters on duedate and any other value filters on dated;
            ' the two branches differ only in that column. str selects Method 1 lines and is the
            ' only fragment limited to the voucher number in ReportFilters(7). asstr selects
            ' Method 2 lines under the same item, record type, t3, date, v4, v5 and v6 conditions.
            If ReportFilters(6) = "Due" Then
                ' Single quotes in the voucher number are doubled, so A'1 becomes 'A''1'. Val
                ' turns ReportFilters(1) and (8) into numbers: "12" and "12abc" both give 12, and
                ' an empty value gives 0, which then filters v4=0 or v5=0. The item code and the
                ' FromDateEng results are inserted without quotes.
                str = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.itemcode = " & masterso.MasterName2Code(ReportFilters(0), eMasterType.ItemMaster, 0) & " and V1.rectype in (" & RecordType.JobWorkChalan & ") and V1.t3<>'1' and V1.duedate>=" & FromDateEng(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & FromDateEng(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & Val(ReportFilters(1) & "") & " and V1.v5=" & Val(ReportFilters(8) & "") & " and V1.v6 in(1,2) "

                ' No voucher-number or refcode condition is applied here. The refcode of each
                ' parent row is appended when that parent's child query is built, so asstr on its
                ' own would match Method 2 lines of every reference in the period.
                asstr = " V2.Method=2 and V2.itemcode = " & masterso.MasterName2Code(ReportFilters(0), eMasterType.ItemMaster, 0) & " and V2.rectype in (" & RecordType.JobWorkChalan & ") and V2.t3<>'1' and V2.duedate>=" & FromDateEng(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & FromDateEng(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & Val(ReportFilters(1) & "") & " and V2.v5=" & Val(ReportFilters(8) & "") & " and V2.v6 in(1,2) "

                Dim pendrstr As String = "  and t.refcode=V1.refcode and t.itemcode = " & masterso.MasterName2Code(ReportFilters(0), eMasterType.ItemMaster, 0) & " and t.rectype in (" & RecordType.JobWorkChalan & ") and t.t3<>'1' and t.duedate>=" & FromDateEng(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & FromDateEng(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & Val(ReportFilters(1) & "") & " and t.v5=" & Val(ReportFilters(8) & "") & " and t.v6 in(1,2) "
            Else
                ' Same fragments as the "Due" branch, using the document date dated for the period
                ' instead of duedate.
                str = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.itemcode = " & masterso.MasterName2Code(ReportFilters(0), eMasterType.ItemMaster, 0) & " and V1.rectype in (" & RecordType.JobWorkChalan & ") and V1.t3<>'1' and V1.dated>=" & FromDateEng(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & FromDateEng(CDate(ReportFilters(3)), 0, False) & " and V1.v4=" & Val(ReportFilters(1) & "") & " and V1.v5=" & Val(ReportFilters(8) & "") & " and V1.v6 in(1,2) "

                asstr = " V2.Method=2 and V2.itemcode = " & masterso.MasterName2Code(ReportFilters(0), eMasterType.ItemMaster, 0) & " and V2.rectype in (" & RecordType.JobWorkChalan & ") and V2.t3<>'1' and V2.dated>=" & FromDateEng(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & FromDateEng(CDate(ReportFilters(3)), 0, False) & " and V2.v4=" & Val(ReportFilters(1) & "") & " and V2.v5=" & Val(ReportFilters(8) & "") & " and V2.v6 in(1,2) "

                Dim pendrstr As String = "  and t.refcode=V1.refcode and t.itemcode = " & masterso.MasterName2Code(ReportFilters(0), eMasterType.ItemMaster, 0) & " and t.rectype in (" & RecordType.JobWorkChalan & ") and t.t3<>'1' and t.dated>=" & FromDateEng(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & FromDateEng(CDate(ReportFilters(3)), 0, False) & " and t.v4=" & Val(ReportFilters(1) & "") & " and t.v5=" & Val(ReportFilters(8) & "") & " and t.v6 in(1,2) "
            End If


            ' msqtystr lists the per-line quantity columns of the inner V1 select under aliases
            ' ending in 1. msqty sums those aliases in the outer grouped select and adds the unit
            ' names. The loops read exactly the resulting names: mqty/aqty/sqty with
            ' munit/aunit/sunit for All and Both, and qty with unit otherwise.
            Dim msqtystr As String
            Dim msqty As String

            If ReportFilters(5) = "All" Then
                msqtystr = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                ' Each unit name is found in two steps. The master1 row whose code is the item
                ' code and whose mastertype is 6 supplies a code in v1 (munit), v4 (aunit) or v8
                ' (sunit). The name of the master1 row with that code is then returned.
                msqty = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                ' The SubUnit test either appends to the strings built under AltUnit or, when
                ' AltUnit is off, replaces them. With both settings off, msqtystr and msqty stay
                ' Nothing, which concatenates as an empty string, and the query returns no
                ' quantity fields.
                If InventorySettings.AltUnit = True Then
                    msqtystr = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    msqty = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                If InventorySettings.SubUnit = True And InventorySettings.AltUnit = True Then
                    msqtystr = msqtystr & ",V1.SubQty as sqty1"
                    msqty = msqty & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf InventorySettings.SubUnit = True Then
                    msqtystr = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    msqty = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                ' Main, Alternate and Sub each pick a different quantity and unit source but
                ' expose them under the same aliases qty and unit. This is why the row code needs
                ' only one single-unit branch for all three.
                msqtystr = ",V1.MainQty as qty1"
                msqty = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                msqtystr = ",V1.AltQty as qty1"
                msqty = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                msqtystr = ",V1.SubQty as qty1"
                msqty = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If

            Dim msqtystrm As String
            Dim msqtym As String

            ' These are the same layouts for the Method 2 child query, except that every sum is
            ' multiplied by -1: lines adding up to 30 come back as -30 in mqty or qty. That signed
            ' value is both shown under Adj. and subtracted from the running balance.
            If ReportFilters(5) = "All" Then
                msqtystrm = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                msqtym = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty ,sum(sqty1)*-1 as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(5) = "Both" Then
                If InventorySettings.AltUnit = True Then
                    msqtystrm = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    msqtym = " ,sum(mqty1)*-1 as mqty  ,sum(aqty1)*-1 as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If
                If InventorySettings.SubUnit = True And InventorySettings.AltUnit = True Then
                    msqtystrm = msqtystrm & ",V2.SubQty as sqty1"
                    msqtym = msqtym & " ,sum(sqty1)*-1 as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf InventorySettings.SubUnit = True Then
                    msqtystrm = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    msqtym = " ,sum(mqty1)*-1 as mqty ,sum(sqty1)*-1 as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(5) = "Main" Then
                msqtystrm = ",V2.MainQty as qty1"
                msqtym = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Alternate" Then
                msqtystrm = ",V2.AltQty as qty1"
                msqtym = " ,sum(qty1)*-1 as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(5) = "Sub" Then
                msqtystrm = ",V2.SubQty as qty1"
                msqtym = " ,sum(qty1)*-1 as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"

            End If

            ' Reused buffer for one ListView row, filled from index 0 in column order. Each row
            ' blanks indexes 0 to 37, which covers the widest layout: 5 leading columns plus 20 in
            ' "Both" with both settings on, or 25 cells.
            Dim arr(40) As String
            TrnCode = -1

            ' The inner query takes matching V1 lines with the chosen quantity columns. The outer
            ' query groups them so each voucher, reference, item, party and flag combination
            ' becomes one row with summed quantities. It also adds the item name from the master1
            ' column named by ReportFilters(4), where a "]" is doubled to stay inside the
            ' brackets, and the party name.
            Dim sql As String = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode " &
                ",(select [" & Replace(ReportFilters(4) & "", "]", "]]") & "] from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & msqty & ","

            ' The series code is read from tran1 for the same vchcode and is later written into
            ' each row's Tag next to vchcode and vchtype.
            sql += " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("

            sql += " select   V1.dated, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & msqtystr & " from vchitemref as V1 "

            sql += " where "

            sql += " ( " & str & ")"
            ' Because v6 is in the GROUP BY, lines of one voucher with v6 = 1 and v6 = 2 come back
            ' as separate rows. Each row is then placed under Generated or Consumed according to
            ' its own v6.
            sql += " ) as v " &
                    " Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

            Dim tqty As Double = 0
            Dim bqty As Double = 0
            Dim taqty As Double = 0
            Dim tsqty As Double = 0

            Dim qty As Double = 0
            Dim aqty As Double = 0
            Dim alt As Double = 1
            Dim sqty As Double = 0
            Dim subqty As Double = 0
            Dim sub1 As Double = 1
            Dim sub2 As Double = 1


            rs = New Recordset
            ' rs is read once from start to end with EOF and MoveNext and is closed after the
            ' loop. Its RecordCount feeds the progress bar.
            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            tmpentercnt = 1
            Dim lvitem As ListViewItem
            Dim i As Integer


            While rs.EOF = False
                ' The abort flag is checked once per parent row, not inside the child loop. This
                ' method sets reportAbort to True on every exit, so rows are read only if the flag
                ' has been set back to False before the call; otherwise the loop ends at once and
                ' the list shows only its columns.
                If AppGlobals.reportAbort Then
                    Exit While
                End If
                ' With 4 records the bar shows 25, 50, 75 and 100. The counter is incremented
                ' after it is used, so the last row sets exactly 100.
                PrgressBar.Value = (tmpentercnt / rs.RecordCount) * 100
                tmpentercnt += 1

                ' Every cell is blanked so that positions this row leaves unwritten, such as
                ' parent-row Adj. and Pending cells, cannot show text from the previous parent or
                ' child row.
                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                arr(4) = ""
                arr(5) = ""
                arr(6) = ""
                arr(7) = ""
                arr(8) = ""
                arr(9) = ""
                arr(10) = ""
                arr(11) = ""
                arr(12) = ""
                arr(13) = ""
                arr(14) = ""
                arr(15) = ""
                arr(16) = ""
                arr(17) = ""
                arr(18) = ""
                arr(19) = ""
                arr(20) = ""
                arr(21) = ""
                arr(22) = ""
                arr(23) = ""
                arr(24) = ""
                arr(25) = ""
                arr(26) = ""

                arr(27) = ""
                arr(28) = ""
                arr(29) = ""
                arr(30) = ""
                arr(31) = ""
                arr(32) = ""
                arr(33) = ""
                arr(34) = ""
                arr(35) = ""
                arr(36) = ""
                arr(37) = ""

                ' i is the write position. Each unit group advances it by exactly five whether it
                ' is filled or left blank, so cells stay aligned with the columns and with
                ' Throw_Total_Footer.
                i = 0

                ' Seeds the running balances qty, aqty and subqty from this parent row's summed
                ' quantities, and the child rows below subtract from them. A balance that a branch
                ' does not assign keeps its previous value.
                If ReportFilters(5) = "All" Or ReportFilters(5) = "Both" Then
                    If ReportFilters(5) = "All" Then
                        qty = rs.Fields("mqty").Value
                        aqty = rs.Fields("aqty").Value
                        subqty = rs.Fields("sqty").Value
                    ElseIf InventorySettings.AltUnit = True Then
                        qty = rs.Fields("mqty").Value
                        aqty = rs.Fields("aqty").Value
                        If InventorySettings.SubUnit = True Then subqty = rs.Fields("sqty").Value

                    ElseIf InventorySettings.SubUnit = True Then
                        qty = rs.Fields("mqty").Value
                        subqty = rs.Fields("sqty").Value
                    End If
                Else
                    ' In single-unit modes a null sum starts the balance at 0, so the first
                    ' child's Pending cell shows only that child's own signed sum.
                    If IsDBNull(rs.Fields("qty").Value) = False Then
                        qty = rs.Fields("qty").Value
                    Else
                        qty = 0
                    End If

                End If

                If AppGlobals.Comp_CompanyDateType = DateTypeEng Then
                    ' The date cell follows the same rule as the header: DateConvert when the
                    ' company date type matches DateTypeEng, otherwise dd-MM-yyyy.
                    arr(i) = DateConvert(rs.Fields("dated").Value)
                Else
                    arr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                arr(i) = rs.Fields("refno").Value
                i = i + 1
                If ReportFilters(9) = "Y" Then
                    ' Written only when the Tracking. No. column exists, so the positions of W.O.
                    ' No. and the later cells match the header in both layouts.
                    arr(i) = rs.Fields("t1").Value
                    i = i + 1
                End If

                arr(i) = Trim(rs.Fields("vchno").Value)
                i = i + 1
                ' Vch. Type shows the short name that the master service returns for the row's
                ' vchtype code.
                arr(i) = masterso.Vchtype2ShortName(rs.Fields("vchtype").Value)
                i = i + 1
                ' Parent row in "All": for each unit whose sum is not null, the group gets the
                ' unit name and then the sum under Generated when v6 = 1 or under Consumed when v6
                ' = 2, with Adj. and Pending left blank. A null sum blanks all five cells. Without
                ' tracking, a v6 = 1 row with mqty 100 puts 100.00 at index 5 and adds 100 to
                ' Throw_Total_Footer(5).
                If ReportFilters(5) = "All" Then
                    If IsDBNull(rs.Fields("mqty").Value) = False Then
                        arr(i) = rs.Fields("munit").Value
                        i = i + 1

                        If rs.Fields("v6").Value = 1 Then
                            arr(i) = FormatDecimal(rs.Fields("mqty").Value, 2)
                            ' A blank footer slot is set to 0 first so that CDbl can read it. The
                            ' total is then stored back as text with two decimals and converted
                            ' again on the next row.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty").Value), 2)
                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        ' A v6 value other than 1 or 2 cannot appear because the WHERE clause
                        ' keeps only v6 in (1,2), so exactly one of these two cells receives the
                        ' quantity.
                        If rs.Fields("v6").Value = 2 Then
                            arr(i) = FormatDecimal(rs.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty").Value), 2)
                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                    Else
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1

                    End If

                    ' The alternate group always starts five cells after the main group (index 9
                    ' without tracking), whatever the main group held.
                    If IsDBNull(rs.Fields("aqty").Value) = False Then
                        arr(i) = rs.Fields("aunit").Value
                        i = i + 1

                        If rs.Fields("v6").Value = 1 Then
                            arr(i) = FormatDecimal(rs.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty").Value), 2)

                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1

                        End If

                        If rs.Fields("v6").Value = 2 Then
                            arr(i) = FormatDecimal(rs.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty").Value), 2)

                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                    Else
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                    End If

                    ' The sub group follows at index 14 without tracking, so an "All" parent row
                    ' ends at index 18 or 19.
                    If IsDBNull(rs.Fields("sqty").Value) = False Then
                        arr(i) = rs.Fields("sunit").Value
                        i = i + 1

                        If rs.Fields("v6").Value = 1 Then
                            arr(i) = FormatDecimal(rs.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty").Value), 2)
                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        If rs.Fields("v6").Value = 2 Then
                            arr(i) = FormatDecimal(rs.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty").Value), 2)
                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                    Else
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                    End If
                ElseIf ReportFilters(5) = "Both" Then

                    ' Follows the "Both" column layout. With AltUnit on, a main group is followed
                    ' by an alternate group; with SubUnit on, another main group is followed by a
                    ' sub group. With both on, the main sum is written and totalled in each main
                    ' group, at different footer positions.
                    If InventorySettings.AltUnit = True Then
                        If IsDBNull(rs.Fields("mqty").Value) = False Then
                            arr(i) = rs.Fields("munit").Value
                            i = i + 1

                            If rs.Fields("v6").Value = 1 Then
                                arr(i) = FormatDecimal(rs.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty").Value), 2)


                                i = i + 1


                            Else
                                arr(i) = ""
                                i = i + 1


                            End If
                            If rs.Fields("v6").Value = 2 Then
                                arr(i) = FormatDecimal(rs.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty").Value), 2)

                                i = i + 1

                            Else
                                arr(i) = ""
                                i = i + 1


                            End If
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1

                        End If

                        If IsDBNull(rs.Fields("aqty").Value) = False Then
                            arr(i) = rs.Fields("aunit").Value
                            i = i + 1

                            If rs.Fields("v6").Value = 1 Then
                                arr(i) = FormatDecimal(rs.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty").Value), 2)
                                i = i + 1

                            Else
                                arr(i) = ""
                                i = i + 1

                            End If

                            If rs.Fields("v6").Value = 2 Then
                                arr(i) = FormatDecimal(rs.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("aqty").Value), 2)

                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1

                            End If
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' This second main group is filled from the same mqty field as the one above,
                    ' so both main groups of a parent row show the same value.
                    If InventorySettings.SubUnit = True Then
                        If IsDBNull(rs.Fields("mqty").Value) = False Then
                            arr(i) = rs.Fields("munit").Value
                            i = i + 1

                            If rs.Fields("v6").Value = 1 Then
                                arr(i) = FormatDecimal(rs.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty").Value), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1

                            End If
                            If rs.Fields("v6").Value = 2 Then
                                arr(i) = FormatDecimal(rs.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("mqty").Value), 2)
                                i = i + 1


                            Else
                                arr(i) = ""
                                i = i + 1


                            End If
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1

                        End If

                        If IsDBNull(rs.Fields("sqty").Value) = False Then
                            arr(i) = rs.Fields("sunit").Value
                            i = i + 1

                            If rs.Fields("v6").Value = 1 Then
                                arr(i) = FormatDecimal(rs.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty").Value), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1

                            End If
                            If rs.Fields("v6").Value = 2 Then
                                arr(i) = FormatDecimal(rs.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("sqty").Value), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1

                            End If
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        End If
                    End If

                Else
                    ' Single-unit parent row: the group reads the qty and unit aliases, and the
                    ' same v6 rule places the sum under Generated or Consumed.
                    If IsDBNull(rs.Fields("qty").Value) = False Then
                        arr(i) = rs.Fields("unit").Value
                        i = i + 1

                        If rs.Fields("v6").Value = 1 Then
                            arr(i) = FormatDecimal(rs.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty").Value), 2)

                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        If rs.Fields("v6").Value = 2 Then
                            arr(i) = FormatDecimal(rs.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rs.Fields("qty").Value), 2)

                            i = i + 1
                        Else
                            arr(i) = ""
                            i = i + 1

                        End If
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                    Else
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1
                        arr(i) = ""
                        i = i + 1


                    End If

                End If

                ' The Tag holds vchcode, series code and vchtype, each followed by a semicolon.
                ' Child rows are tagged the same way from their own fields, so each row carries
                ' its own voucher rather than its parent's.
                lvitem = New ListViewItem(arr)
                lvitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("series").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(lvitem)

                ' The child query is built and run once per parent row. It has the same shape as
                ' the parent query but runs over V2 lines that match asstr and share this parent's
                ' refcode, using the negated sums from msqtym. If two parent rows share a refcode,
                ' such as the v6 = 1 and v6 = 2 rows of one voucher, the same children are listed
                ' under each one.
                Dim sqlm As String = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode " &
                  ",(select [" & Replace(ReportFilters(4) & "", "]", "]]") & "] from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & msqtym & ","

                sqlm += " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("

                sqlm += " select   V2.dated, V2.vchno,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & msqtystrm & " from vchitemref as V2 "

                sqlm += " where "

                ' The refcode is appended unquoted, exactly as read from the parent recordset,
                ' after the closing of the asstr conditions and inside the parentheses.
                sqlm = sqlm & " ( " & asstr & " and V2.refcode=" & rs.Fields("refcode").Value & ")"
                sqlm += " ) as v " &
                        " Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

                Dim rsm As Recordset
                rsm = New Recordset
                rsm = QueryExecutor.RunSqlQueryReturn(sqlm, 1)


                ' Child rows are added right after their parent, so the list reads parent, its
                ' children, next parent.
                While rsm.EOF = False



                    ' Blanked again so that positions past the last group written for this child
                    ' hold no text from the parent or the previous child.
                    arr(0) = ""
                    arr(1) = ""
                    arr(2) = ""
                    arr(3) = ""
                    arr(4) = ""
                    arr(5) = ""
                    arr(6) = ""
                    arr(7) = ""
                    arr(8) = ""
                    arr(9) = ""
                    arr(10) = ""
                    arr(11) = ""
                    arr(12) = ""
                    arr(13) = ""
                    arr(14) = ""
                    arr(15) = ""
                    arr(16) = ""
                    arr(17) = ""
                    arr(18) = ""
                    arr(19) = ""
                    arr(20) = ""
                    arr(21) = ""
                    arr(22) = ""
                    arr(23) = ""
                    arr(24) = ""
                    arr(25) = ""
                    arr(26) = ""

                    arr(27) = ""
                    arr(28) = ""
                    arr(29) = ""
                    arr(30) = ""
                    arr(31) = ""
                    arr(32) = ""
                    arr(33) = ""
                    arr(34) = ""
                    arr(35) = ""
                    arr(36) = ""
                    arr(37) = ""

                    i = 0

                    If AppGlobals.Comp_CompanyDateType = DateTypeEng Then
                        arr(i) = DateConvert(rsm.Fields("dated").Value)
                    Else
                        arr(i) = Format(rsm.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    arr(i) = rsm.Fields("refno").Value
                    i = i + 1
                    ' Same tracking test as the parent row, so child cells line up under the same
                    ' headers.
                    If ReportFilters(9) = "Y" Then
                        arr(i) = rsm.Fields("t1").Value
                        i = i + 1
                    End If

                    arr(i) = Trim(rsm.Fields("vchno").Value)
                    i = i + 1
                    arr(i) = masterso.Vchtype2ShortName(rsm.Fields("vchtype").Value)
                    i = i + 1
                    ' Child row in "All": Generated and Consumed stay blank, Adj. gets the child's
                    ' signed sum, and Pending gets the absolute value of the balance after that
                    ' sum is subtracted. Both the Adj. and the Pending cells are added to the
                    ' footer.
                    If ReportFilters(5) = "All" Then
                        If IsDBNull(rsm.Fields("mqty").Value) = False Then
                            arr(i) = rsm.Fields("munit").Value
                            i = i + 1

                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = FormatDecimal(rsm.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("mqty").Value), 2)

                            i = i + 1
                            qty = qty - rsm.Fields("mqty").Value
                            ' A negative balance is shown as its absolute value, and the next issue
                            ' subtracts from the signed balance. For example, from 20, an issue of
                            ' 40 gives -20, which is shown as 20; a further issue of 5 shows 25.
                            arr(i) = FormatDecimal(Math.Abs(qty), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            ' The Pending footer adds the shown balance of every child row, not
                            ' only the last one. Balances of 70 and then 10 add 80 to this slot.
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(qty), 2)

                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1

                        End If

                        If IsDBNull(rsm.Fields("aqty").Value) = False Then
                            arr(i) = rsm.Fields("aunit").Value
                            i = i + 1

                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = FormatDecimal(rsm.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("aqty").Value), 2)
                            i = i + 1
                            ' The alternate balance aqty is kept apart from qty and is seeded only
                            ' from the parent's aqty sum.
                            aqty = aqty - rsm.Fields("aqty").Value
                            arr(i) = FormatDecimal(Math.Abs(aqty), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(aqty), 2)
                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1

                        End If

                        If IsDBNull(rsm.Fields("sqty").Value) = False Then
                            arr(i) = rsm.Fields("sunit").Value
                            i = i + 1

                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = FormatDecimal(rsm.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("sqty").Value), 2)
                            i = i + 1
                            ' Likewise, subqty runs on its own from the parent's sqty sum. Each of
                            ' the three balances is reseeded when the next parent row is read.
                            subqty = subqty - rsm.Fields("sqty").Value
                            arr(i) = FormatDecimal(Math.Abs(subqty), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(subqty), 2)
                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then
                        ' Mirrors the parent-row layout for "Both": with AltUnit on, a main group
                        ' and an alternate group, each with blank Generated and Consumed, the
                        ' child sum under Adj. and the balance under Pending.
                        If InventorySettings.AltUnit = True Then
                            If IsDBNull(rsm.Fields("mqty").Value) = False Then
                                arr(i) = rsm.Fields("munit").Value
                                i = i + 1

                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = FormatDecimal(rsm.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("mqty").Value), 2)

                                i = i + 1
                                qty = qty - rsm.Fields("mqty").Value
                                arr(i) = FormatDecimal(Math.Abs(qty), 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(qty), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1

                            End If

                            If IsDBNull(rsm.Fields("aqty").Value) = False Then
                                arr(i) = rsm.Fields("aunit").Value
                                i = i + 1

                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = FormatDecimal(rsm.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("aqty").Value), 2)


                                i = i + 1
                                aqty = aqty - rsm.Fields("aqty").Value
                                arr(i) = FormatDecimal(Math.Abs(aqty), 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(aqty), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                            End If
                        End If
                        ' With SubUnit on, a second main group and then the sub group are written,
                        ' matching the Main, Sub columns added for this setting.
                        If InventorySettings.SubUnit = True Then

                            If IsDBNull(rsm.Fields("mqty").Value) = False Then
                                arr(i) = rsm.Fields("munit").Value
                                i = i + 1

                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = FormatDecimal(rsm.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("mqty").Value), 2)

                                i = i + 1
                                qty = qty - rsm.Fields("mqty").Value
                                arr(i) = FormatDecimal(Math.Abs(qty), 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(qty), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1

                            End If

                            If IsDBNull(rsm.Fields("sqty").Value) = False Then
                                arr(i) = rsm.Fields("sunit").Value
                                i = i + 1

                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = FormatDecimal(rsm.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("sqty").Value), 2)
                                i = i + 1
                                subqty = subqty - rsm.Fields("sqty").Value
                                arr(i) = FormatDecimal(Math.Abs(subqty), 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(subqty), 2)
                                i = i + 1
                            Else
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                                arr(i) = ""
                                i = i + 1
                            End If
                        End If

                    Else
                        ' Single-unit child row: Adj. gets the signed qty sum and Pending the
                        ' absolute running balance, with the same footer accumulation as the
                        ' multi-unit groups.
                        If IsDBNull(rsm.Fields("qty").Value) = False Then
                            arr(i) = rsm.Fields("unit").Value
                            i = i + 1

                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = FormatDecimal(rsm.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + CDbl(rsm.Fields("qty").Value), 2)
                            i = i + 1
                            qty = qty - rsm.Fields("qty").Value
                            arr(i) = FormatDecimal(Math.Abs(qty), 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Math.Abs(qty), 2)
                            i = i + 1

                        Else
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1
                            arr(i) = ""
                            i = i + 1

                        End If

                    End If

                    lvitem = New ListViewItem(arr)
                    ' Same Tag format as the parent row, built from this child's own vchcode,
                    ' series and vchtype.
                    lvitem.Tag = rsm.Fields("vchcode").Value & ";" & rsm.Fields("series").Value & ";" & rsm.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitem)

                    rsm.MoveNext()
                End While
                ' rsm is closed for every parent row before rs moves on. rs itself is closed once
                ' all parent rows are listed or the abort flag has stopped the loop.
                rsm.Close()
                rs.MoveNext()
            End While
            rs.Close()
        End If


        ' Shared tail for both paths. The list is set to details view with grid lines and
        ' whole-row selection, the progress bar is hidden, and AppGlobals.tmpentercnt and
        ' reportAbort are left True.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub

End Class
