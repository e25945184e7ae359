' Fills a ListView with a pending purchase order detail report. It reads order lines (method 1)
' for one party, item, reference number, MC, bin and parameter set, plus adjustment lines (method
' 2) that share the same refcode and rectype. The columns are laid out according to the unit mode
' and the price flag, and the header labels show the filters. One SQL union over vchitemref is run
' through QueryExecutor, and the rows are walked in date and voucher order. Order rows show the
' total ordered quantity. Adjustment rows show the adjusted quantity and a running pending balance
' seeded from that total, while footer totals build up in Throw_Total_Footer by column index.
' AppGlobals.reportAbort can stop the fill. On exit both AppGlobals flags are set to True, and
' ReportReload is set so that a later call with RefreshReport checked skips the rebuild.
Imports System.Data.SQLite
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Object
Imports ADODB

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 reference number, 2 item name, 3 and 4
    ''' from and to dates, 5 'Due' to filter on due date instead of voucher date, 6 unit mode
    ''' ('All', 'Main', 'Alternate' or 'Sub'), 7 'Y' to add price and amount columns, 8 refcode, 9
    ''' rectype, 10 MC name, 11 bin name, 12 to 16 para1 to para5. Indices 0 to 16 are all read.
    ''' Entries 3 and 4 must convert with CDate and entries 8 and 9 with CLng, or the call throws
    ''' before any query runs.
    ''' </summary>
    Public Sub loadPurcOrdersPartyParaWisedet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This is the short path. When a refresh is requested and an earlier call already built
        ' the list (ReportReload True), nothing is queried again. The abort flag is raised, the
        ' progress bar is hidden and control falls through to the shared tail after End If.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here tells the caller the report is loaded. The
            ' next call with RefreshReport checked then takes the short path above.
            ReportReload = True
            LableHading.Text = "Pending Purchase Order Details"
            ' Both rows and columns are cleared because the column set depends on filters 6 and 7
            ' and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Resets the header and footer labels and the totals array before new totals are
            ' summed into Throw_Total_Footer below.
            clearfooter1details(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearfooter1details(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The first five columns are the same in every mode. The row code writes reference
            ' number, date, voucher number, type and item name into cells 0 to 4 in this order.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            ' In 'All' mode each of the three units gets a block of unit, ordered, adjusted and
            ' pending columns, plus price and amount when filter 7 is 'Y'. That gives 5 + 3 × 6 =
            ' 23 columns with price and 5 + 3 × 4 = 17 without it. The loop fills cells in exactly
            ' this order, so a change here must be mirrored there.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                ' The alternate unit block has the same shape as the main block above, so its
                ' cells start six columns later when prices are on and four columns later when
                ' they are off.
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Single-unit mode has one block of four columns, or six with price, giving 9 or
                ' 11 columns in all. Filter 6 must be 'Main', 'Alternate' or 'Sub' here, because
                ' the SQL adds the unit and qty1 fields only for those values and the loop reads
                ' them.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The date range caption follows the company date setting: FormatCompanyDate when the
            ' company uses ADCompDateType, otherwise a fixed dd-MM-yyyy pattern. The loop makes
            ' the same choice for each row's date.
            If AppGlobals.Comp_CompanyDateType = ADCompDateType Then
                Lbl_Header2.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(3))) & " To : " & FormatCompanyDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' The bin name is shown only when bins are enabled. The parameter codes are turned
            ' into names only for display; the SQL below uses the raw codes.
            If InventorySettings.EnableBin = True Then
                Lbl_Header3.Text = "Bin Name : " & ReportFilters(11) & ", Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            Else
                Lbl_Header3.Text = "Para1:" & MasterData.MasterParameterCode2Name(ReportFilters(12)) & ", Para2:" & MasterData.MasterParameterCode2Name(ReportFilters(13)) & ", Para3:" & MasterData.MasterParameterCode2Name(ReportFilters(14)) & ", Para4:" & MasterData.MasterParameterCode2Name(ReportFilters(15)) & ", Para5:" & MasterData.MasterParameterCode2Name(ReportFilters(16)) & ""
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)
            Lbl_Header5.Text = "MC Name : " & ReportFilters(10)
            ' Holds one row's cell texts and is reused for every row. Its 41 slots cover the
            ' widest layout of 23 cells.
            Dim tmpStrArr(40) As String
            Dim RecSno As Long = -1
            ' The date condition is written with the ip alias, so it fits only inside the
            ' correlated subqueries below, all of which alias vchitemref as ip.
            Dim DateConStr As String
            Dim Str3 As String
            ' Parameter codes and the reference number go into the SQL as quoted literals, so each
            ' single quote is doubled. Appending an empty string first turns a Nothing entry into
            ' an empty string.
            Dim SqlPara1 As String = Replace(ReportFilters(12) & "", "'", "''")
            Dim SqlPara2 As String = Replace(ReportFilters(13) & "", "'", "''")
            Dim SqlPara3 As String = Replace(ReportFilters(14) & "", "'", "''")
            Dim SqlPara4 As String = Replace(ReportFilters(15) & "", "'", "''")
            Dim SqlPara5 As String = Replace(ReportFilters(16) & "", "'", "''")
            Dim SqlRefNo As String = Replace(ReportFilters(1) & "", "'", "''")
            ' refcode and rectype are converted to Long, so they are written into the SQL unquoted
            ' as numbers. A non-numeric filter value makes CLng throw here.
            Dim SqlRefCode As Long = CLng(ReportFilters(8))
            Dim SqlRecType As Long = CLng(ReportFilters(9))
            ' Filter 5 chooses which date column bounds the range: due date when it is 'Due',
            ' otherwise the voucher date. The outer WHERE of both union branches repeats the same
            ' choice.
            If ReportFilters(5) = "Due" Then
                DateConStr = " and ip.duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                DateConStr = " and ip.dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and ip.dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' First union branch, order lines with method 1. Each row gets its voucher series from
            ' tran1 and its item and party names from master1 through correlated lookups. The
            ' whole union is wrapped in parentheses, which close just before the ORDER BY.
            Str3 = "(select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Str3 = Str3 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' In this branch the quantity columns are not the row's own quantity. Each is the
                ' total over all method 1 rows of voucher type 13 with the same item, MC, bin,
                ' refcode, rectype and parameters in the date range. If two matching order lines
                ' carry 60 and 40, both rows report mqty1 = 100. The tl and p columns are a
                ' constant 0, so both branches return the same column list for UNION ALL.
                Str3 = Str3 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The names shown as units are found through the item master row: its v1, v4 and
                ' v8 values are matched against master1 codes to give munit, aunit and sunit.
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' Same total as mqty1, taken from the AltQty column.
                Str3 = Str3 & " (select sum(AltQty)from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as aqty1,0 as tlaqty1,0 as paqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                ' Same total again, taken from the SubQty column.
                Str3 = Str3 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as sqty1,0 as tlsqty1,0 as psqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' The single-unit modes produce the same shape under the neutral aliases qty1,
                ' tlqty1, pqty1 and unit, picking Mainqty, AltQty or SubQty. This lets the loop
                ' read one set of field names for all three modes.
                Str3 = Str3 & " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as qty1,0 as tlqty1,0 as pqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Str3 = Str3 & " (select sum(AltQty) from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as qty1,0 as tlqty1,0 as pqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Str3 = Str3 & " (select sum(SubQty) from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as qty1,0 as tlqty1,0 as pqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' The total ordered amount is built on the same basis as the quantities, and the loop
            ' divides it by the quantity to get the price. tlamt is 0 in this branch.
            Str3 = Str3 & " (select sum(amount) from vchitemref as ip where ip.vchtype in (13)  and ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and  ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as amt,0 as tlamt"
            If ReportFilters(5) = "Due" Then
                ' The outer filter keeps order lines only: method 1, the given rectype, voucher
                ' type 13, and the chosen date column inside the range.
                Str3 = Str3 & "  from vchitemref where  method=1 and rectype = " & SqlRecType & "  and vchtype in (13)  and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Str3 = Str3 & "  from vchitemref where  method=1 and rectype = " & SqlRecType & "  and vchtype in (13)  and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' Item, MC, bin and party names are turned into codes with MasterName2Code, and each
            ' result is written into the SQL unquoted.
            Str3 = Str3 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & " and mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " "
            Str3 = Str3 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " and para1='" & SqlPara1 & "' and para2='" & SqlPara2 & "' and para3='" & SqlPara3 & "' and para4='" & SqlPara4 & "' and para5='" & SqlPara5 & "'"
            ' This narrows the order lines further to one reference number and refcode.
            Str3 = Str3 & " and refno = '" & SqlRefNo & "' and refcode =" & SqlRefCode & "  and rectype = " & SqlRecType & ""
            ' Grouping on every key column folds rows with identical keys into a single report
            ' row.
            Str3 = Str3 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 "
            ' UNION ALL keeps every row from both branches, so the two selects must list the same
            ' number of columns in the same order.
            Str3 = Str3 & " union all "
            ' Second branch, adjustment lines with method 2. Its outer WHERE filters only on
            ' method, rectype, date range and refcode, not on party, item, MC, bin, parameters or
            ' reference number.
            Str3 = Str3 & " select dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
            Str3 = Str3 & "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' The adjusted quantity is the sum of method 2 rows on this same voucher line with this
                ' refcode and date range. It is not restricted by item, bin or paras.
                Str3 = Str3 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as mqty1,"
                ' tlmqty1 is the same total ordered quantity that the first branch calls mqty1. An
                ' adjustment row uses it to seed the pending balance.
                Str3 = Str3 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlmqty1,"
                ' pmqty1 is the negated sum over the whole voucher for this refcode and date
                ' range, with no method filter.
                Str3 = Str3 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & SqlRecType & " and ip.refcode=" & SqlRefCode & "" & DateConStr & " and ip.vchcode=vchitemref.vchcode) as pmqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "
                ' aqty1, tlaqty1 and paqty1 repeat the three main-unit columns for the alternate
                ' quantity.
                Str3 = Str3 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as aqty1,"
                Str3 = Str3 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlaqty1,"
                Str3 = Str3 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & "" & DateConStr & " and ip.vchcode=vchitemref.vchcode) as paqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "
                ' sqty1, tlsqty1 and psqty1 repeat the same three columns for the sub quantity.
                Str3 = Str3 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & "  and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno) as sqty1,"
                Str3 = Str3 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlsqty1,"
                Str3 = Str3 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & "" & DateConStr & " and ip.vchcode=vchitemref.vchcode) as psqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then
                ' These are the single-unit versions of the adjusted, total ordered and
                ' voucher-wide columns, under the same neutral aliases as in the first branch.
                Str3 = Str3 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                Str3 = Str3 & " (select sum(Mainqty) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlqty1,"
                Str3 = Str3 & " (select sum(Mainqty)*-1 from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & "" & DateConStr & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Alternate" Then
                Str3 = Str3 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                Str3 = Str3 & " (select sum(AltQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlqty1,"
                Str3 = Str3 & " (select sum(AltQty)*-1 from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & "" & DateConStr & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            ElseIf ReportFilters(6) = "Sub" Then
                Str3 = Str3 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & " and ip.vchcode=vchitemref.vchcode and ip.itemsrno=vchitemref.itemsrno and ip.srno=vchitemref.srno ) as qty1,"
                Str3 = Str3 & " (select sum(SubQty) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlqty1,"
                Str3 = Str3 & " (select sum(SubQty)*-1 from vchitemref as ip where ip.rectype = " & SqlRecType & " and ip.refcode=" & SqlRefCode & "" & DateConStr & " and ip.vchcode=vchitemref.vchcode) as pqty1,"
                Str3 = Str3 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
            End If
            ' Here amt is the negated sum of method 2 amounts over the whole voucher, not per
            ' line, and tlamt is the total ordered amount. The loop prices adjustment rows from
            ' tlamt, not from amt.
            Str3 = Str3 & " (select sum(amount)*-1  from vchitemref as ip where ip.rectype = " & SqlRecType & "  and ip.refcode=" & SqlRefCode & " and ip.method=2 " & DateConStr & "  and ip.vchcode=vchitemref.vchcode) as amt,"
            Str3 = Str3 & " (select sum(amount) from vchitemref as ip where ip.rectype = " & SqlRecType & "   and ip.itemcode=vchitemref.itemcode and ip.mccode=" & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and ip.bincode=" & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & "  and ip.vchtype<>0     and ip.refcode=" & SqlRefCode & " and ip.para1='" & SqlPara1 & "' and ip.para2='" & SqlPara2 & "' and ip.para3='" & SqlPara3 & "' and ip.para4='" & SqlPara4 & "' and ip.para5='" & SqlPara5 & "'  and ip.method=1 " & DateConStr & " ) as tlamt"
            ' The outer filter for adjustment lines uses the same date column choice as the first
            ' branch.
            If ReportFilters(5) = "Due" Then
                Str3 = Str3 & "  from vchitemref where method=2 and rectype = " & SqlRecType & " and duedate>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            Else
                Str3 = Str3 & "  from vchitemref where method=2 and rectype = " & SqlRecType & " and dated>=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & DateToSql(CDate(ReportFilters(4)), 0, False) & ""
            End If
            Str3 = Str3 & " and refcode =" & SqlRefCode & "  and rectype = " & SqlRecType & ""
            ' The final order (date, voucher, item line, sub line, refcode) fixes the sequence in
            ' which the loop meets rows. The running pending balance depends on that sequence.
            Str3 = Str3 & " group by dated,itemsrno,srno,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype,para1,para2,para3,para4,para5 )order by dated,vchcode,itemsrno,srno,refcode"
            ' Running-balance state for adjustment rows. Each unit has a seed flag and a running
            ' value: mtoqFlag and mtoq for main, atoq and ltoq for alternate, stoqFlag and tstoq
            ' for sub, moq and toq for single-unit modes. The flags are set once and never reset
            ' in the loop, so the balance carries across all adjustment rows of the report.
            Dim toq As Double = 0
            Dim moq As Double = 0
            Dim tamtq As Double = 0
            Dim tlqty1 As Double = 0
            Dim mtoq As Double = 0
            Dim mtoqFlag As Double = 0
            Dim ttoq As Double = 0
            Dim tlqty As Double = 0
            Dim ltoq As Double = 0
            Dim atoq As Double = 0
            Dim stoq As Double = 0
            Dim tlaqty As Double = 0
            Dim tstoq As Double = 0
            Dim stoqFlag As Double = 0
            Dim ptamtq As Double = 0
            Dim tlsqty As Double = 0
            ' This new Recordset is replaced by the one QueryExecutor returns.
            Dim tmprs As ADODB.Recordset = New ADODB.Recordset
            Dim itmp As ListViewItem
            Dim j As Integer
            ' The loop divides by RecordCount for the progress bar, so the returned recordset must
            ' report its row count.
            tmprs = QueryExecutor.RunSqlQueryReturn(Str3, 1)
            ' tmpcntr counts processed rows for the progress bar.
            tmpcntr = 1
            Do While tmprs.EOF = False
                ' Raising AppGlobals.reportAbort stops the fill between rows; rows already added
                ' stay in the list.
                If AppGlobals.reportAbort = True Then Exit Do
                ' The bar is set before each row is filled. For 50 rows it shows 2, 4, 6 and so on
                ' up to 100.
                PrgressBar.Value = tmpcntr / tmprs.RecordCount * 100
                tmpcntr = tmpcntr + 1
                ' Slots are blanked because the array is reused for each row. Cells that are
                ' skipped when a value is null, such as price and amount on adjustment rows, must
                ' not keep the previous row's text.
                tmpStrArr(0) = "" : tmpStrArr(1) = "" : tmpStrArr(2) = "" : tmpStrArr(3) = "" : tmpStrArr(4) = "" : tmpStrArr(5) = "" : tmpStrArr(6) = "" : tmpStrArr(7) = "" : tmpStrArr(8) = "" : tmpStrArr(9) = "" : tmpStrArr(10) = "" : tmpStrArr(11) = "" : tmpStrArr(12) = "" : tmpStrArr(13) = "" : tmpStrArr(14) = "" : tmpStrArr(15) = "" : tmpStrArr(16) = "" : tmpStrArr(17) = "" : tmpStrArr(18) = "" : tmpStrArr(19) = "" : tmpStrArr(20) = "" : tmpStrArr(21) = "" : tmpStrArr(22) = "" : tmpStrArr(23) = "" : tmpStrArr(24) = "" : tmpStrArr(25) = "" : tmpStrArr(12) = "" : tmpStrArr(27) = "" : tmpStrArr(28) = "" : tmpStrArr(29) = "" : tmpStrArr(30) = "" : tmpStrArr(31) = "" : tmpStrArr(32) = "" : tmpStrArr(33) = "" : tmpStrArr(34) = "" : tmpStrArr(35) = "" : tmpStrArr(36) = "" : tmpStrArr(37) = ""
                ' j is the column index of the next cell. It also indexes Throw_Total_Footer, so
                ' each total lands under its own column.
                j = 0
                ' The method value tells an order row from the first branch apart from an
                ' adjustment row from the second.
                If tmprs.Fields("method").Value = 1 Then
                    ' A negative total amount is flipped to positive in the recordset field itself
                    ' before price and amount use it.
                    If tmprs.Fields("amt").Value < 0 Then tmprs.Fields("amt").Value = tmprs.Fields("amt").Value * (-1)
                    tmpStrArr(j) = tmprs.Fields("refno").Value : j = j + 1
                    If AppGlobals.Comp_CompanyDateType = ADCompDateType Then
                        tmpStrArr(j) = FormatCompanyDate(CDate(tmprs.Fields("dated").Value))
                    Else
                        tmpStrArr(j) = Format(tmprs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    j = j + 1
                    ' When vchcode is negative, the reference number goes in the voucher number
                    ' column instead of vchno.
                    If tmprs.Fields("vchcode").Value < 0 Then
                        tmpStrArr(j) = Trim(tmprs.Fields("refno").Value) : j = j + 1
                    Else
                        tmpStrArr(j) = Trim(tmprs.Fields("vchno").Value) : j = j + 1
                    End If
                    ' The Type column holds the short name that MasterData gives for the row's
                    ' voucher type.
                    tmpStrArr(j) = MasterData.Vchtype2ShortName(CLng(tmprs.Fields("vchtype").Value)) : j = j + 1
                    tmpStrArr(j) = tmprs.Fields("Iname").Value : j = j + 1
                    ' For an order row in 'All' mode, each unit's ordered total goes in its Ord.
                    ' Qty cell and into the footer total, and the adjusted and pending cells stay
                    ' blank.
                    If ReportFilters(6) = "All" Then
                        tmpStrArr(j) = tmprs.Fields("munit").Value : j = j + 1
                        ' A blank footer slot is seeded with 0 before the CDbl addition, since
                        ' CDbl of an empty string throws.
                        tmpStrArr(j) = RoundFmt(tmprs.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("mqty1").Value), 2) : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the total ordered amount divided by that unit's total
                            ' ordered quantity, so 1500 over 100 gives 15.00. The same amount is
                            ' repeated under each unit block.
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value) / (tmprs.Fields("mqty1").Value), 2) : j = j + 1
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value), 2) : j = j + 1
                        End If
                        tmpStrArr(j) = tmprs.Fields("aunit").Value : j = j + 1
                        tmpStrArr(j) = RoundFmt(tmprs.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("aqty1").Value), 2) : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value) / (tmprs.Fields("aqty1").Value), 2) : j = j + 1
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value), 2) : j = j + 1
                        End If
                        tmpStrArr(j) = tmprs.Fields("sunit").Value : j = j + 1
                        tmpStrArr(j) = RoundFmt(tmprs.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("sqty1").Value), 2) : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value) / (tmprs.Fields("sqty1").Value), 2) : j = j + 1
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value), 2) : j = j + 1
                        End If
                    Else
                        ' A single-unit order row fills one block the same way from qty1 and unit.
                        tmpStrArr(j) = tmprs.Fields("unit").Value : j = j + 1
                        tmpStrArr(j) = RoundFmt(tmprs.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("qty1").Value), 2) : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        If ReportFilters(7) = "Y" Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value) / (tmprs.Fields("qty1").Value), 2) : j = j + 1
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("amt").Value), 2) : j = j + 1
                        End If
                    End If
                    itmp = New ListViewItem(tmpStrArr)
                    ' The Tag joins vchcode, series and vchtype with semicolons and a trailing
                    ' semicolon, giving 512;3;13; for code 512, series 3 and type 13.
                    itmp.Tag = tmprs.Fields("vchcode").Value & ";" & tmprs.Fields("series").Value & ";" & tmprs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itmp)
                Else
                    ' tlamt is made positive when it is present, because price and amount on
                    ' adjustment rows are based on it.
                    If IsDBNull(tmprs.Fields("tlamt").Value) = False AndAlso tmprs.Fields("tlamt").Value < 0 Then tmprs.Fields("tlamt").Value = tmprs.Fields("tlamt").Value * (-1)
                    tmpStrArr(j) = tmprs.Fields("refno").Value : j = j + 1
                    If AppGlobals.Comp_CompanyDateType = ADCompDateType Then
                        tmpStrArr(j) = FormatCompanyDate(CDate(tmprs.Fields("dated").Value))
                    Else
                        tmpStrArr(j) = Format(tmprs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    j = j + 1
                    If tmprs.Fields("vchcode").Value < 0 Then
                        tmpStrArr(j) = Trim(tmprs.Fields("refno").Value) : j = j + 1
                    Else
                        tmpStrArr(j) = Trim(tmprs.Fields("vchno").Value) : j = j + 1
                    End If
                    tmpStrArr(j) = MasterData.Vchtype2ShortName(CLng(tmprs.Fields("vchtype").Value)) : j = j + 1
                    tmpStrArr(j) = tmprs.Fields("Iname").Value : j = j + 1
                    ' For an adjustment row in 'All' mode, the ordered cell stays blank. The
                    ' adjusted quantity is shown and totalled as a positive number, followed by
                    ' the pending balance.
                    If ReportFilters(6) = "All" Then
                        tmpStrArr(j) = tmprs.Fields("munit").Value : j = j + 1
                        tmpStrArr(j) = "" : j = j + 1
                        ' A negative adjusted quantity is shown and totalled as its absolute
                        ' value, so -30 appears as 30.00 and adds 30 to the footer.
                        If tmprs.Fields("mqty1").Value < 0 Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("mqty1").Value) * (-1), 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl((tmprs.Fields("mqty1").Value) * (-1)), 2) : j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(tmprs.Fields("mqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("mqty1").Value), 2) : j = j + 1
                        End If
                        ' A null total ordered quantity, meaning no matching order lines, counts
                        ' as 0 when seeding.
                        If IsDBNull(tmprs.Fields("tlmqty1").Value) = True Then
                            tlqty = 0
                        Else
                            tlqty = tmprs.Fields("tlmqty1").Value
                        End If
                        ' The first adjustment row seeds the balance as total ordered plus its own
                        ' raw adjusted quantity, and later rows only add theirs. With 100 ordered
                        ' and adjustments stored as -30 and then -20, the pending cell shows 70.00
                        ' and then 50.00.
                        If mtoqFlag = 0 Then
                            mtoq = tlqty + tmprs.Fields("mqty1").Value
                            mtoqFlag = 1
                        Else
                            ttoq = mtoq + tmprs.Fields("mqty1").Value
                            mtoq = ttoq
                        End If
                        ' The balance is displayed without its sign, so an over-adjusted balance
                        ' of -10 appears as 10.00. It is not added to the footer.
                        If mtoq < 0 Then
                            tmpStrArr(j) = RoundFmt(mtoq * (-1), 2) : j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(mtoq, 2) : j = j + 1
                        End If
                        ' On adjustment rows, price is total ordered amount over total ordered
                        ' quantity, and amount is that price times the signed running balance.
                        ' tlamt 1500 and tlmqty1 100 give 15.00, and a balance of 70 gives
                        ' 1050.00. When the total quantity is null, both cells stay blank but j
                        ' still advances so later cells keep their columns.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmprs.Fields("tlmqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlmqty1").Value), 2)
                            j = j + 1
                            If Not IsDBNull(tmprs.Fields("tlmqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlmqty1").Value) * (mtoq), 2)
                            j = j + 1
                        End If
                        ' The alternate unit follows the same pattern.
                        tmpStrArr(j) = tmprs.Fields("aunit").Value : j = j + 1
                        tmpStrArr(j) = ""
                        j = j + 1
                        If tmprs.Fields("aqty1").Value < 0 Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("aqty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl((tmprs.Fields("aqty1").Value) * (-1)), 2)
                            j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(tmprs.Fields("aqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("aqty1").Value), 2) : j = j + 1
                        End If
                        If IsDBNull(tmprs.Fields("tlaqty1").Value) = True Then
                            tlaqty = 0
                        Else
                            tlaqty = tmprs.Fields("tlaqty1").Value
                        End If
                        ' For the alternate unit, atoq is the seed flag, ltoq holds the running
                        ' balance and stoq is only a temporary sum.
                        If atoq = 0 Then
                            ltoq = tlaqty + tmprs.Fields("aqty1").Value
                            atoq = 1
                        Else
                            stoq = ltoq + tmprs.Fields("aqty1").Value
                            ltoq = stoq
                        End If
                        If ltoq < 0 Then
                            tmpStrArr(j) = RoundFmt(ltoq * (-1), 2) : j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(ltoq, 2) : j = j + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmprs.Fields("tlaqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlaqty1").Value), 2)
                            j = j + 1
                            If Not IsDBNull(tmprs.Fields("tlaqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlaqty1").Value) * (ltoq), 2)
                            j = j + 1
                        End If
                        ' The sub unit repeats the pattern once more.
                        tmpStrArr(j) = tmprs.Fields("sunit").Value : j = j + 1
                        tmpStrArr(j) = ""
                        j = j + 1
                        If tmprs.Fields("sqty1").Value < 0 Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("sqty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl((tmprs.Fields("sqty1").Value) * (-1)), 2)
                            j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(tmprs.Fields("sqty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("sqty1").Value), 2) : j = j + 1
                        End If
                        If IsDBNull(tmprs.Fields("tlsqty1").Value) = True Then
                            tlsqty = 0
                        Else
                            tlsqty = tmprs.Fields("tlsqty1").Value
                        End If
                        ' For the sub unit, stoqFlag is the seed flag, tstoq holds the running
                        ' balance and ptamtq is only a temporary sum.
                        If stoqFlag = 0 Then
                            tstoq = tlsqty + tmprs.Fields("sqty1").Value
                            stoqFlag = 1
                        Else
                            ptamtq = tstoq + tmprs.Fields("sqty1").Value
                            tstoq = ptamtq
                        End If
                        If tstoq < 0 Then
                            tmpStrArr(j) = RoundFmt(tstoq * (-1), 2) : j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(tstoq, 2) : j = j + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmprs.Fields("tlsqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlsqty1").Value), 2)
                            j = j + 1
                            If Not IsDBNull(tmprs.Fields("tlsqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlsqty1").Value) * (tstoq), 2)
                            j = j + 1
                        End If
                    Else
                        ' A single-unit adjustment row reads the neutral fields, with moq as the
                        ' seed flag and toq as the running balance.
                        tmpStrArr(j) = tmprs.Fields("unit").Value : j = j + 1
                        tmpStrArr(j) = ""
                        j = j + 1
                        If tmprs.Fields("qty1").Value < 0 Then
                            tmpStrArr(j) = RoundFmt((tmprs.Fields("qty1").Value) * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl((tmprs.Fields("qty1").Value) * (-1)), 2)
                            j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(tmprs.Fields("qty1").Value, 2) : If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                            Throw_Total_Footer(j) = RoundFmt(CDbl(Throw_Total_Footer(j)) + CDbl(tmprs.Fields("qty1").Value), 2) : j = j + 1
                        End If
                        If IsDBNull(tmprs.Fields("tlqty1").Value) = True Then
                            tlqty1 = 0
                        Else
                            tlqty1 = tmprs.Fields("tlqty1").Value
                        End If
                        ' As in 'All' mode, only the first adjustment row adds tlqty1; after that
                        ' each row adds only its own qty1 to toq.
                        If moq = 0 Then
                            toq = tlqty1 + tmprs.Fields("qty1").Value
                            moq = 1
                        Else
                            tamtq = toq + tmprs.Fields("qty1").Value
                            toq = tamtq
                        End If
                        If toq < 0 Then
                            tmpStrArr(j) = RoundFmt(toq * (-1), 2) : j = j + 1
                        Else
                            tmpStrArr(j) = RoundFmt(toq, 2) : j = j + 1
                        End If
                        ' Price and amount come from tlamt and tlqty1 in the same way as in 'All'
                        ' mode, with toq as the balance.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(tmprs.Fields("tlqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlqty1").Value), 2)
                            j = j + 1
                            If Not IsDBNull(tmprs.Fields("tlqty1").Value) Then tmpStrArr(j) = RoundFmt((tmprs.Fields("tlamt").Value) / (tmprs.Fields("tlqty1").Value) * (toq), 2)
                            j = j + 1
                        End If
                    End If
                    ' Both row kinds end by adding one item whose cells come from tmpStrArr in
                    ' column order.
                    itmp = New ListViewItem(tmpStrArr)
                    itmp.Tag = tmprs.Fields("vchcode").Value & ";" & tmprs.Fields("series").Value & ";" & tmprs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(itmp)
                End If
                ' Moves to the next row; the loop ends at EOF or on abort.
                tmprs.MoveNext()
            Loop
            ' The recordset is closed only on the rebuild path.
            tmprs.Close()
        End If
        ' This shared tail runs on both paths: detail view with grid lines and full-row selection,
        ' then FixColumns with this report's key.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        FixColumns("PurcOrdersPartyParaWisedet", MastList)
        ' Both flags are set to True on every exit, whether the list was rebuilt, stopped early or
        ' skipped. A reportAbort still True at the next call ends that call's fill loop at its
        ' first row unless it is cleared in between.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint, so the hidden progress bar and the new list show before
        ' control returns.
        Application.DoEvents()
    End Sub
End Class
