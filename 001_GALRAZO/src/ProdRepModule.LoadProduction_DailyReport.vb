' Builds a one-day production sheet in a ListView with one row per production voucher of the
' chosen date, ordered by time period. Each row holds per-item quantities, a weighted total, and
' each item's share within that voucher. The method first queries the items produced that day to
' lay out the columns. It then queries the vouchers, and for each one runs per-item queries to
' fill a row array whose positions must match those columns. Column totals build up in the
' caller's Throw_Total_Footer array, and the AppGlobals.reportAbort flag lets the row loops stop
' early.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ADODB
Partial Public Class ProdRepModule
    Inherits Object
#Region "ProductionDailyReportRemoved"

    ''' <summary>
    ''' ReportFilters item 0 is a series name or "--All Series--" and item 1 is the report date.
    ''' ReportReload and RefreshReport together decide whether this call rebuilds the report or only
    ''' stops a load already under way.
    ''' </summary>
    Public Sub LoadProduction_DailyReport(ByRef LableHading As System.Windows.Forms.Label _
, ByRef PrgressBar As System.Windows.Forms.ProgressBar _
, ByRef MastList As System.Windows.Forms.ListView _
, ByRef ReportFilters As System.Collections.ArrayList _
, ByRef Throw_Total_Footer() As String _
, ByRef Lbl_Header2 As Windows.Forms.Label _
, ByRef Lbl_Header3 As Windows.Forms.Label _
, ByRef Lbl_Header4 As Windows.Forms.Label _
, ByRef Lbl_Header5 As Windows.Forms.Label _
, ByRef Lbl_Footer1 As Windows.Forms.Label _
, ByRef Lbl_Footer2 As Windows.Forms.Label _
, ByRef Lbl_Footer3 As Windows.Forms.Label _
, ByRef Lbl_Footer4 As Windows.Forms.Label _
, ByRef SelectedMaster() As String _
, ByRef RefreshReport As Windows.Forms.CheckBox _
, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Long

        Dim tttime As String
        Dim rs4p As Recordset
        Dim tstr44 As String
        Dim max As Integer
        Dim addVal() As String
        Dim ItemCode() As String
        Dim MastItem As ListViewItem
        Dim MasterCounter As Double, MasterCounterk As Double, total1 As Double
        Dim dstr As String
        Dim rsEntries As Recordset
        Dim tmax As Integer
        Dim sstr As String
        Dim rs4 As Recordset

        ' When the refresh box is ticked and a load has already started, the call acts as a stop
        ' request. It raises the abort flag that the row loops poll and returns without clearing
        ' or rebuilding anything.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Marks a load as started, so a repeated call with RefreshReport ticked takes the stop
        ' path above.
        ReportReload = True

        LableHading.Text = "Production Daily Sheet"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim mseriescodetemp As String
        ' With Option Strict Off the integer is stored as the text "-1". It keeps that value
        ' unless the tag series lookup finds a row, and it is spliced into every "seriescode in
        ' (...)" clause.
        mseriescodetemp = -1
        Dim Tmprs As ADODB.Recordset
        ' When tag series grouping is on, p1 of the matching mastertype 51 record is used as the
        ' series list for the "--All Series--" filter.
        If AppOptions.GeneralDetails.EnableTagSeriesGroup Then
            Tmprs = New ADODB.Recordset
            Tmprs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            tstr44 = "select top 1 p1 from master1  where mastertype=51 and code =" & AppOptions.GeneralDetails.TagSeriesGroup & " "
            Tmprs = QueryExecutor.RunSqlQueryReturn(tstr44, 1)
            If Tmprs.RecordCount > 0 Then
                mseriescodetemp = Tmprs.Fields("p1").Value
            End If
        End If


        ' Column order must match the row array: Time Period, one "(1)" column per item, Total,
        ' then one "(2)" column per item. For 3 items that makes 8 columns, indexes 0 to 7.
        MastList.Columns.Add("Time Period", 100, HorizontalAlignment.Center)

        ' One header per distinct mastercode1 on the date, taken from production vouchers that are
        ' approved or have v40 non-zero and where v1>0. The label joins the item name with the
        ' name of the master its v1 points to.
        sstr = " Select concat((select Name from master1 where code in (tran2.mastercode1)),' (',(select name from master1 where (code in (select v1 from master1 as b where  (Code = Tran2.Mastercode1)))),')') as itemName,mastercode1,dated  "
        sstr = sstr & " from tran2  where trantype=1 "
        sstr = sstr & " and vchtype=" & enmVchType.ProductionSheet & " and v1>0 "
        sstr = sstr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) "
        If ReportFilters.Item(0) = "--All Series--" Then
            If AppOptions.GeneralDetails.EnableTagSeriesGroup Then sstr = sstr & " and seriescode in (" & mseriescodetemp & ") "
        Else
            sstr = sstr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 6) & "  "
        End If

        ' The filter date passes through FirstDayFinYYYYMMDD before comparing with dated, and
        ' every query below uses the same conversion.
        sstr = sstr & "  and dated =  " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & " group by mastercode1,dated "
        sstr = sstr & " order by itemname"

        rs4 = New ADODB.Recordset
        rs4 = QueryExecutor.RunSqlQueryReturn(sstr, 1)

        While rs4.EOF = False
            MastList.Columns.Add(rs4.Fields("itemName").Value & " (1)", 150, HorizontalAlignment.Center)
            rs4.MoveNext()
        End While
        MastList.Columns.Add("Total", 100, HorizontalAlignment.Center)

        'added for production percentage
        sstr = " select concat((select Name from master1 where code in (tran2.mastercode1)),' (',(select name from master1 where (code in (select v1 from master1 as b where  (Code = Tran2.Mastercode1)))),')') as itemName,mastercode1,dated  "
        ' The same item query runs again so the percentage columns follow Total in the same order
        ' as the quantity columns.
        sstr = sstr & " from tran2  where trantype=1 "
        sstr = sstr & " and vchtype=" & enmVchType.ProductionSheet & " and v1>0 "
        sstr = sstr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) "
        If ReportFilters.Item(0) = "--All Series--" Then
            If AppOptions.GeneralDetails.EnableTagSeriesGroup Then sstr = sstr & " and seriescode in (" & mseriescodetemp & ") "
        Else
            sstr = sstr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 6) & "  "
        End If

        sstr = sstr & "  and dated =  " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & " group by mastercode1,dated "
        sstr = sstr & " order by itemname"

        rs4p = New ADODB.Recordset
        rs4p = QueryExecutor.RunSqlQueryReturn(sstr, 1)

        While rs4p.EOF = False
            MastList.Columns.Add(rs4p.Fields("itemName").Value & " (2)", 150, HorizontalAlignment.Center)
            rs4p.MoveNext()
        End While

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Lbl_Header4.Text = "Company Name : " & AppGlobals.Comp_Name
        Lbl_Header5.Text = "Date : " & Format(CDate(ReportFilters.Item(1)), "dd-MMM-yyyy")

        ' One row's cells go into addVal (indexes 0 to 400) and the day's item codes into ItemCode
        ' (indexes 0 to 800).
        ReDim addVal(400)
        ReDim ItemCode(800)

        ' The inner query sums count(*)*v1 per voucher and v1, and the outer query regroups by
        ' voucher and op1 time from vchotherinfo. This gives one row per voucher ordered by time;
        ' count1 itself is not read below.
        dstr = "select vchcode,time,sum(count1) as count1 from (select vchcode,(select op1 from vchotherinfo where vchcode=tran2.vchcode) as time,count(*)*v1 as count1 from tran2 "
        dstr = dstr & " where trantype=1  and vchtype=" & enmVchType.ProductionSheet & " and v1>0  and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) "


        If ReportFilters.Item(0) = "--All Series--" Then
            If AppOptions.GeneralDetails.EnableTagSeriesGroup Then dstr = dstr & " and seriescode in (" & mseriescodetemp & ") "
        Else
            dstr = dstr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 6) & "  "
        End If

        dstr = dstr & "and dated = " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & "  group by vchcode,V1) as v group by v.vchcode,v.time order by v.time"


        rsEntries = New ADODB.Recordset
        rsEntries = QueryExecutor.RunSqlQueryReturn(dstr, 1)

        ' ReportRowNo starts at 1 and is used before it is incremented, so with 4 vouchers the bar
        ' shows 25, 50, 75 and 100.
        ReportRowNo = 1

        If rsEntries.RecordCount > 0 Then

            While rsEntries.EOF = False
                ' Abort is checked before each row and each item fetch. Returning here keeps the
                ' rows already added and leaves the progress bar visible.
                If AppGlobals.reportAbort = True Then Exit Sub
                PrgressBar.Value = ReportRowNo / rsEntries.RecordCount * 100
                ReportRowNo = ReportRowNo + 1
                MasterCounterk = 0
                Dim tstr As String
                tstr = ""

                ' Counts distinct items for the date and series. The query is rerun for every
                ' voucher with the same filters.
                tstr = "select count(mastercode1) as k from (select mastercode1  from tran2  where trantype=1 "
                tstr = tstr & " and vchtype=" & enmVchType.ProductionSheet & "  and v1>0 "
                tstr = tstr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) "

                If ReportFilters.Item(0) = "--All Series--" Then
                    If AppOptions.GeneralDetails.EnableTagSeriesGroup Then tstr = tstr & " and seriescode in (" & mseriescodetemp & ") "
                Else
                    tstr = tstr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 6) & "  "
                End If

                tstr = tstr & "and dated =  " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & "  group by mastercode1 ) as j"

                Dim rsCount As ADODB.Recordset
                rsCount = New ADODB.Recordset
                rsCount = QueryExecutor.RunSqlQueryReturn(tstr, 1)

                If rsEntries.RecordCount > 0 Then
                    max = rsCount.Fields("k").Value

                    ' With k items a row needs 2k+2 cells, indexes 0 to 2k+1. For k=3, max becomes
                    ' 7, and all those cells are reset to "0" so no value carries over from the
                    ' previous row.
                    max = (max * 2) + 2

                    max = max - 1
                End If

                Dim k As Integer
                For k = 0 To max
                    addVal(k) = "0"
                Next
                MasterCounter = 0
                ' Slot 0 holds the time period name, and a null time leaves "0" there.
                ' MasterCounter then walks along the row cell by cell.
                If Not VB.IsDBNull(rsEntries.Fields("time").Value) Then addVal(MasterCounter) = MasterData.MasterOptFldCode2Name(rsEntries.Fields("time").Value)
                MasterCounter = MasterCounter + 1

                ' From here max is the last item index (k-1) for both item loops.
                max = rsCount.Fields("k").Value
                max = max - 1

                sstr = ""
                ' Item codes are read in name order, and ItemCode position k supplies the code for
                ' the k-th item cell in both loops.
                sstr = " Select (select Name from master1 where code in (tran2.mastercode1)) as itemName,mastercode1,dated  "
                sstr = sstr & " from tran2  where trantype=1 "
                sstr = sstr & " and vchtype=" & enmVchType.ProductionSheet & " and v1>0 "
                sstr = sstr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) "
                If ReportFilters.Item(0) = "--All Series--" Then
                    If AppOptions.GeneralDetails.EnableTagSeriesGroup Then sstr = sstr & " and seriescode in (" & mseriescodetemp & ") "
                Else
                    sstr = sstr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 6) & "  "
                End If
                sstr = sstr & "  and dated =  " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & " group by mastercode1,dated "
                sstr = sstr & " order by itemname"

                rs4p = New ADODB.Recordset
                rs4p = QueryExecutor.RunSqlQueryReturn(sstr, 1)

                tmax = 0
                While rs4p.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    ItemCode(tmax) = rs4p.Fields("mastercode1").Value
                    tmax = tmax + 1
                    rs4p.MoveNext()
                End While

                ' For each item this reads count*v1 within the current voucher, plus the item
                ' master's v5, which serves as a weight for the total.
                For k = 0 To max
                    tttime = ""
                    tttime = " select (count(*)*v1) as countk,(select v5 from master1 where code in (tran2.mastercode1)) as v5 "
                    tttime = tttime & " from tran2  where trantype=1  and vchtype=" & enmVchType.ProductionSheet & " and v1>0 " & " and vchcode in (select vchcode from tran1 "
                    tttime = tttime & " where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) and dated =  " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & "  and vchcode=" & rsEntries.Fields("vchcode").Value & " and mastercode1= " & ItemCode(k) & " "
                    tttime = tttime & " group by vchcode, mastercode1,v1 "

                    Dim rsPrd As Recordset
                    rsPrd = New ADODB.Recordset
                    rsPrd = QueryExecutor.RunSqlQueryReturn(tttime, 1)
                    Dim AddValueGot As String

                    ' Only the first returned row is read. No row means the item is absent from
                    ' this voucher, so its cell is "0" and no totals change.
                    If rsPrd.RecordCount > 0 Then
                        AddValueGot = rsPrd.Fields("countk").Value
                    Else
                        AddValueGot = ""
                    End If

                    If AddValueGot = "" Then
                        addVal(MasterCounter) = "0"
                    Else
                        addVal(MasterCounter) = rsPrd.Fields("countk").Value
                        ' Weighted total example: countk 10 with v5 1.5 plus countk 4 with v5 2
                        ' gives 23.
                        MasterCounterk = MasterCounterk + (addVal(MasterCounter) * rsPrd.Fields("v5").Value)
                        ' Footer entries may be blank after ClearReportLabels, so they start at 0
                        ' before adding. The footer index equals the column index.
                        If VB.Len(VB.Trim(Throw_Total_Footer(MasterCounter))) = 0 Then Throw_Total_Footer(MasterCounter) = 0
                        Throw_Total_Footer(MasterCounter) = CDbl(Throw_Total_Footer(MasterCounter)) + CDbl(addVal(MasterCounter))
                    End If

                    MasterCounter = MasterCounter + 1
                Next
                ' The weighted total sits at index k+1, right after the last quantity cell, and is
                ' rounded to 2 decimals.
                addVal(MasterCounter) = FormatDecimal(MasterCounterk, 2)
                If VB.Len(VB.Trim(Throw_Total_Footer(MasterCounter))) = 0 Then Throw_Total_Footer(MasterCounter) = 0
                Throw_Total_Footer(MasterCounter) = FormatDecimal(CDbl(Throw_Total_Footer(MasterCounter)) + CDbl(addVal(MasterCounter)), 2)
                ' total1 follows the running footer total, so after the last row it holds the sum
                ' of every row's weighted total. For example, rows of 23 and 12.5 give 35.50,
                ' which is shown in Lbl_Footer2.
                total1 = Throw_Total_Footer(MasterCounter)
                MasterCounter = MasterCounter + 1


                For k = 0 To max

                    ' addition for production percentage
                    Dim tstrp As String
                    tstrp = ""
                    ' Share equals this item's V1*v5 divided by the sum of V1*v5 over all item/v1
                    ' groups in the same voucher, and the row count is not part of it. For
                    ' example, 10*2=20 and 5*4=20 give 0.5 each. No series filter is needed
                    ' because vchcode already narrows the query.
                    tstrp = tstrp & "   select (V1*(select v5 from master1 where code in (tran2.mastercode1)))/( select sum(f) from "
                    tstrp = tstrp & " (  SELECT (V1*(select v5 from master1 where code in (tran2.mastercode1))) AS F FROM TRAN2"
                    tstrp = tstrp & "  where trantype=1  and vchtype=" & enmVchType.ProductionSheet & " and v1>0  and vchcode in (select vchcode from tran1  "
                    tstrp = tstrp & " where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) and dated = " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & "  AND VCHCODE=" & rsEntries.Fields("vchcode").Value & "    "
                    tstrp = tstrp & " group by vchcode, mastercode1,v1 ) as o) as agee from tran2 "
                    tstrp = tstrp & " where trantype=1  and vchtype=" & enmVchType.ProductionSheet & " and v1>0  "
                    tstrp = tstrp & " and vchcode in (select vchcode from tran1  where (v40 <> 0 or approvalstatus=0) and vchtype=" & enmVchType.ProductionSheet & " ) and"
                    tstrp = tstrp & " dated = " & FirstDayFinYYYYMMDD(CDate(ReportFilters.Item(1)), 0, False) & "  AND VCHCODE=" & rsEntries.Fields("vchcode").Value & " AND Mastercode1=" & ItemCode(k) & "  group by vchcode, mastercode1,v1 "

                    Dim rsPrdp As Recordset
                    rsPrdp = New ADODB.Recordset
                    rsPrdp = QueryExecutor.RunSqlQueryReturn(tstrp, 1)

                    ' No row leaves the percentage cell at "0"; otherwise the fraction is shown
                    ' with FormatPercent.
                    If rsPrdp.RecordCount > 0 Then
                        addVal(MasterCounter) = FormatPercent(rsPrdp.Fields("agee").Value)
                    Else
                        addVal(MasterCounter) = "0"
                    End If
                    ' The counter is not advanced past the last percentage cell; it restarts at 0
                    ' on the next row.
                    If k = max Then
                        MasterCounter = MasterCounter
                    Else
                        MasterCounter = MasterCounter + 1
                    End If

                Next


                ' The whole addVal array goes to ListViewItem. Its first element becomes the item
                ' text and the rest become subitems in column order.
                MastItem = New ListViewItem(addVal)
                MastList.Items.Add(MastItem)

                rsEntries.MoveNext()
            End While
        End If


        ' Explains the "(1)" and "(2)" suffixes used in the column headers.
        Lbl_Footer1.Text = "(1) for Production and (2) for Prod Percentage"
        Lbl_Footer2.Text = "Total Production : " & FormatDecimal(total1, 2)

        ' Leaves the same flag state and hidden progress bar as the stop path at the top of the
        ' method.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        System.Windows.Forms.Application.DoEvents()

    End Sub



#End Region

End Class
