' Builds the "List of Gate Pass Out Vouchers" report in a ListView. It reads the positional report
' filters to decide which columns to show, adds those columns, and then runs one SQL query. Each
' record becomes a row whose cells line up with the columns just added. ReportFilters is read by
' index: 0 is the series name, 1 and 2 the inclusive date range, 3 the master1 column shown as
' party name, 4 material centre, 5 prices and amount, 6 tax number, 7 optional fields, 8 approval
' and 9 which units to show. A count query runs first to get the number of distinct vouchers, and
' each row's Tag carries that total with the voucher's ordinal. Column totals are accumulated into
' Throw_Total_Footer at the same index as their column, and the shared flags tmpentercnt and
' reportAbort are set to True whenever the method finishes or skips.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Data.SQLite
Imports System.Windows.Forms

Imports ADODB
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' Every argument is ByRef. ReportReload is set to True during the load so the caller sees that
    ''' a load has happened. Throw_Total_Footer must already be sized for every column added here,
    ''' and each entry must hold blank or numeric text, because entries are read back with CDbl.
    ''' </summary>
    Sub LoadGatePassOutList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label,
                              ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Company settings are read once up front: alternate and sub unit support, and currency
        ' decimals for prices and amounts.
        Dim GeneralDetails As GALRAZO.UserControl.udtGeneral = AppGlobals.UserRights.GeneralDetails
        Dim cmpCurrencyDecimal As Integer = AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace
        Dim CompanyAltUnit As Boolean = AppGlobals.InventorySettings.AltUnit
        Dim CompanySubUnit As Boolean = AppGlobals.InventorySettings.SubUnit
        ' The company's date type is compared with this constant for both the header range and
        ' each row's date, choosing ConvertTodate3 on a match and dd-MM-yyyy otherwise.
        Const DateType As String = CompanyDateTypeAD
        Dim udtVchSeriesSelected As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim tmpLineCnt As Long

        ' When auto-refresh is ticked and a load has already happened, the current list is left as
        ' it is. The progress bar is hidden and the same flags as the normal end are set, so the
        ' caller sees a finished load.
        If RefreshReport.Checked = True And ReportReload Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        End If


        ' FieldCode becomes the text inside every "seriescode in (...)" clause. It starts as -1
        ' and is replaced only when series-group tagging is on and the group record is found.
        Dim FieldCode As String = -1
        If (GeneralDetails.EnableTagSeriesGroup = True) Then
            Dim rsGroupSeries As New ADODB.Recordset
            rsGroupSeries.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The p1 value of the master1 row with mastertype 51 and the configured group code is
            ' pasted unchanged into IN lists. It must therefore be a comma-separated list of
            ' series codes for the later SQL to parse.
            Dim GroupSeriesSql As String = "select top 1 p1 from master1  where mastertype=51 and code =" & GeneralDetails.TagSeriesGroup & " "
            rsGroupSeries = RunSqlQueryReturn(GroupSeriesSql, 1)
            If rsGroupSeries.RecordCount > 0 Then
                FieldCode = rsGroupSeries.Fields.Item("p1").Value

            End If
        End If

        ' These unit flags decide both which column triples are added and which column blocks the
        ' SQL selects, so they are settled before either step.
        Dim AltQty As Boolean = False
        Dim MainQty As Boolean = False
        Dim SubQty As Boolean = False


        ' "All" shows main units plus alternate and sub units only if the company has them
        ' enabled. "Main", "Alternate" or "Sub" shows just that one. Any other text leaves all
        ' three off, so no quantity columns or unit blocks appear.
        If ReportFilters(9) = "All" Then

            MainQty = True
            If CompanyAltUnit = True Then
                AltQty = True
            End If

            If CompanySubUnit = True Then
                SubQty = True
            End If

        ElseIf ReportFilters(9) = "Main" Then
            MainQty = True
        ElseIf ReportFilters(9) = "Alternate" Then
            AltQty = True
            MainQty = False
        ElseIf ReportFilters(9) = "Sub" Then
            SubQty = True
            MainQty = False
        End If

        ' bln1 to bln20 mark which of the selected series' optional fields get a column. They stay
        ' False when all series are chosen.
        Dim bln1 As Boolean = False
        Dim bln2 As Boolean = False
        Dim bln3 As Boolean = False
        Dim bln4 As Boolean = False
        Dim bln5 As Boolean = False
        Dim bln6 As Boolean = False
        Dim bln7 As Boolean = False
        Dim bln8 As Boolean = False
        Dim bln9 As Boolean = False
        Dim bln10 As Boolean = False
        Dim bln11 As Boolean = False
        Dim bln12 As Boolean = False
        Dim bln13 As Boolean = False
        Dim bln14 As Boolean = False
        Dim bln15 As Boolean = False
        Dim bln16 As Boolean = False
        Dim bln17 As Boolean = False
        Dim bln18 As Boolean = False
        Dim bln19 As Boolean = False
        Dim bln20 As Boolean = False

        ' For a single series, OptFld is the number of optional fields in use, and fields 1
        ' through that number are switched on. For example, OptFld = 3 sets bln1, bln2 and bln3. A
        ' value outside 1 to 20 switches none on.
        If ReportFilters(0) <> "--All Series--" Then
            udtVchSeriesSelected = LoadVoucherSeriesConfig(MasterSeriesName2Code(ReportFilters(0), 29), "OptionalWindow", 0)

            If udtVchSeriesSelected.OptFld = 1 Then
                bln1 = True


            ElseIf udtVchSeriesSelected.OptFld = 2 Then
                bln1 = True : bln2 = True
            ElseIf udtVchSeriesSelected.OptFld = 3 Then
                bln1 = True : bln2 = True : bln3 = True
            ElseIf udtVchSeriesSelected.OptFld = 4 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True
            ElseIf udtVchSeriesSelected.OptFld = 5 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True
            ElseIf udtVchSeriesSelected.OptFld = 6 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
            ElseIf udtVchSeriesSelected.OptFld = 7 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True
            ElseIf udtVchSeriesSelected.OptFld = 8 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True
            ElseIf udtVchSeriesSelected.OptFld = 9 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
            ElseIf udtVchSeriesSelected.OptFld = 10 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True
            ElseIf udtVchSeriesSelected.OptFld = 11 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True
            ElseIf udtVchSeriesSelected.OptFld = 12 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
            ElseIf udtVchSeriesSelected.OptFld = 13 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True
            ElseIf udtVchSeriesSelected.OptFld = 14 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True
            ElseIf udtVchSeriesSelected.OptFld = 15 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True : bln15 = True
            ElseIf udtVchSeriesSelected.OptFld = 16 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True : bln15 = True
                bln16 = True
            ElseIf udtVchSeriesSelected.OptFld = 17 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True : bln15 = True
                bln16 = True : bln17 = True
            ElseIf udtVchSeriesSelected.OptFld = 18 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True : bln15 = True
                bln16 = True : bln17 = True : bln18 = True
            ElseIf udtVchSeriesSelected.OptFld = 19 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True : bln15 = True
                bln16 = True : bln17 = True : bln18 = True
                bln19 = True
            ElseIf udtVchSeriesSelected.OptFld = 20 Then
                bln1 = True : bln2 = True : bln3 = True
                bln4 = True : bln5 = True : bln6 = True
                bln7 = True : bln8 = True : bln9 = True
                bln10 = True : bln11 = True : bln12 = True
                bln13 = True : bln14 = True : bln15 = True
                bln16 = True : bln17 = True : bln18 = True
                bln19 = True : bln20 = True
            End If
        End If
        ' Marked as loaded before the rebuild starts, so a later call with auto-refresh ticked
        ' returns at the early exit above.
        ReportReload = True
        LableHading.Text = "List of Gate Pass Out Vouchers"

        ' Rows and columns are dropped so the column set can be rebuilt to match the current
        ' filters.
        MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()
        ' Holds the vchcode of the previous record. Starting at this large value makes the first
        ' record count as the start of a new voucher, unless its own code equals it.
        Dim lngCurVchCode As Double = CDbl("99999999999.99")
        ' Columns are added in exactly the order the loop writes cells into MastArr, since x walks
        ' the same sequence. The order is date, number, party, optional tax number, optional
        ' material centre, item, then the main, alternate and sub blocks, amount and optional
        ' fields. Adding or moving a column here needs the same change in the loop.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        If ReportFilters(6) = "Y" Then
            ' Only the caption depends on the company country; both captions show master1.t10 of
            ' the party.
            If Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If

        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

        ' Each unit block adds quantity and unit, plus price when ReportFilters(5) is "Y", so one
        ' block is two or three columns.
        If MainQty Then
            MastList.Columns.Add("Qty (Main)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Main)", 100, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Price (Main)", 100, HorizontalAlignment.Right)
            End If
        End If
        If AltQty Then
            MastList.Columns.Add("Qty (Alt)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Alt)", 100, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Price (Alt)", 100, HorizontalAlignment.Right)
            End If
        End If
        If SubQty Then
            MastList.Columns.Add("Qty (Sub)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Sub)", 100, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Price (Sub)", 100, HorizontalAlignment.Right)
            End If
        End If


        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If


        ' With a single series, the series' own captions are used for fields 1 to OptFld. With all
        ' series, twenty generic headers Op1 to Op20 are added, since no one series' captions
        ' apply.
        If ReportFilters(7) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then

                If bln1 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln2 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln3 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln4 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln5 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln6 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln7 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln8 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln9 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln10 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln11 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln12 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln13 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln14 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln15 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln16 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln17 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln18 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln19 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln20 = True Then
                    MastList.Columns.Add(udtVchSeriesSelected.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If
        End If

        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : MastList.MultiSelect = True
        CalcHeight("GatePassOutList", MastList)
        ' Holds one row's cells. With every option on, the widest layout is 36 columns: 3 fixed,
        ' tax number, material centre, item, three unit blocks of three, amount and twenty
        ' optional fields. The 91 slots cover that.
        Dim MastArr(90) As String
        Dim PrefixSql As String : Dim PrefixVal As String

        Dim Rsmast As ADODB.Recordset : Dim SqlQuery As String

        ' The count query unions two sets for voucher type 29. The first is the distinct vchcodes
        ' that have tran2 item lines with trantype 1. The second is the distinct cancelled
        ' vouchers from tran1. Both halves use the same filters as the main query, so the count
        ' describes the vouchers that get listed.
        Dim totalentrycntstring As String = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 29 & "" & ""
        Dim totalentrycount As Int64 = 0
        Dim totalentrycntrs As ADODB.Recordset : Dim oldvchcode As Int64 = 0
        ' When ReportFilters(8) is "N", only vouchers whose tran1 row has v40 nonzero or
        ' approvalstatus 0 are kept. Any other value keeps them all.
        If ReportFilters(8) = "N" Then
            totalentrycntstring += " and vchcode in (select vchcode from tran1 where vchtype= " & 29 & " and (v40 <> 0 or approvalstatus=0))  "
        End If



        ' With all series and group tagging on, only the codes in FieldCode are kept. With all
        ' series and tagging off, every series except code 1487 is kept. Otherwise only the single
        ' code looked up from the series name is kept. This three-way rule is repeated in all four
        ' WHERE clauses and must stay the same in each.
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                totalentrycntstring += " and seriescode in (" & FieldCode & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup <> True Then
                totalentrycntstring += " and seriescode <> 1487 "
            End If

        Else
            totalentrycntstring += " and seriescode = " & MasterSeriesName2Code(ReportFilters(0), 29) & "  "
        End If
        ' Both bounds are inclusive, and each date is formatted by FormatDateValue before being
        ' inserted into the SQL.
        totalentrycntstring += " and dated >= " & FormatDateValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateValue(CDate(ReportFilters(2)), 0, False) & " " & ""
        totalentrycntstring += "  group by vchcode "

        'for canceled vouchers


        totalentrycntstring += " union all "
        ' Cancelled vouchers are picked from tran1 by their cancelled flag, so they are counted
        ' even without tran2 item lines.
        totalentrycntstring += " select vchcode from tran1 where vchtype=" & 29 & "and cancelled<>0"
        If ReportFilters(8) = "N" Then
            totalentrycntstring += " and (v40 <> 0 or approvalstatus=0) "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                totalentrycntstring += " and seriescode in (" & FieldCode & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup <> True Then
                totalentrycntstring += " and seriescode <> 1487 "
            End If
        Else
            totalentrycntstring += " and seriescode = " & MasterSeriesName2Code(ReportFilters(0), 29) & "  "
        End If
        totalentrycntstring += " and dated >= " & FormatDateValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateValue(CDate(ReportFilters(2)), 0, False) & " " & ""
        ' The outer select counts the rows of the union. The derived table needs an alias, hence
        ' "as v".
        totalentrycntstring += "  group by vchcode ) as v  "

        totalentrycntrs = New ADODB.Recordset
        totalentrycntrs = RunSqlQueryReturn(totalentrycntstring, 1)

        ' If no row comes back, totalentrycount stays 0.
        If totalentrycntrs.RecordCount > 0 Then
            totalentrycount = totalentrycntrs.Fields.Item("entryno").Value
        End If
        totalentrycntrs.Close()

        'End of entry count calculation

        SqlQuery = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  (select V40 from tran1 where vchcode = tran2.vchcode) as approval ,  "
        ' ReportFilters(3) is inserted as a column name, so it chooses which master1 field is
        ' shown as the party name.
        SqlQuery += " (select " & ReportFilters(3) & " from master1 where code =tran2.v80) as partyName,"

        SqlQuery += " (select Name from master1 where code = tran2.mastercode1 ) as itemName ,"
        ' Each unit block is mirrored, in the same order, in the second half of the UNION ALL.
        ' Both halves must return the same columns, so a block changed in one half needs the same
        ' change in the other.
        If MainQty Then
            SqlQuery += " (Select Name from master1 as m  where m.code=tran2.v4) as munit, v145 as mqty , v43 as mprice,"
        End If
        If AltQty Then
            SqlQuery += "  (Select Name from master1 as m  where m.code=tran2.v7)  as aunit, v146 as aqty, v53 as aprice,"
        End If
        If SubQty Then
            SqlQuery += "  (Select Name from master1 as m  where m.code=tran2.v10) as sunit, v147 as sqty, v54 as sprice,"
        End If

        SqlQuery += " (select v2 from tran1 as t where t.vchcode=tran2.vchcode) as MC,"
        SqlQuery += " (select t10 from master1 where code=tran2.v80) as gstno,"
        ' v151 is the line amount, read into the Amount column and its footer total.
        SqlQuery += " v151  as amount"
        SqlQuery += " from tran2 "
        SqlQuery += " where trantype=1 and vchtype=" & 29 & "" & ""
        If ReportFilters(8) = "N" Then
            SqlQuery += "  and vchcode in (select vchcode from tran1 where vchtype= " & 29 & " and (v40 <> 0 or approvalstatus=0)) "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery += " and seriescode in (" & FieldCode & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup <> True Then
                SqlQuery += " and seriescode <> 1487 "
            End If
        Else
            SqlQuery += " and seriescode = " & MasterSeriesName2Code(ReportFilters(0), 29) & "  "
        End If
        SqlQuery += " and dated >= " & FormatDateValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateValue(CDate(ReportFilters(2)), 0, False) & " " & ""
        SqlQuery += "   "


        'for canceled vouchers
        SqlQuery += " union all "
        ' The second half gives one row per cancelled voucher. It uses srno 0, item name '0', and
        ' zeros for quantities, prices and amount. The party is read from tran1.v1 instead of
        ' tran2.v80.
        SqlQuery += " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,cancelled as cancel, v40 as approval ,   "
        SqlQuery += " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"

        SqlQuery += " '0' as itemName , "
        If MainQty Then
            SqlQuery += " '' as munit, 0 as mqty , 0 as mprice,"
        End If
        If AltQty Then
            SqlQuery += "  ''  as aunit, 0 as aqty, 0 as aprice,"
        End If
        If SubQty Then
            SqlQuery += "  '' as sunit, 0 as sqty, 0 as sprice,"
        End If
        SqlQuery += " tran1.v2 as MC,"
        SqlQuery += " (select t10 from master1 where code = tran1.v1) as gstno,"
        SqlQuery += " 0 as amount"
        SqlQuery += " from tran1 "
        SqlQuery += " where vchtype=" & 29 & " and cancelled<>0"
        If ReportFilters(8) = "N" Then
            SqlQuery += "  and (v40 <> 0 or approvalstatus=0) "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery += " and seriescode in (" & FieldCode & ") "
            End If
            If GeneralDetails.EnableTagSeriesGroup <> True Then
                SqlQuery += " and seriescode <> 1487 "
            End If

        Else
            SqlQuery += " and seriescode = " & MasterSeriesName2Code(ReportFilters(0), 29) & "  "
        End If
        SqlQuery += " and dated >= " & FormatDateValue(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateValue(CDate(ReportFilters(2)), 0, False) & " " & ""
        ' Ordering by date, voucher number, vchcode and srno keeps all rows of one voucher next to
        ' each other. The loop relies on this to show the voucher heading only on the voucher's
        ' first row.
        SqlQuery += "  ) as v order by dated,vchno,vchcode,srno "


        Rsmast = New ADODB.Recordset
        Rsmast = RunSqlQueryReturn(SqlQuery, 1)
        PrefixVal = ""
        ' Header4 and Header5 are set after FillHeader, so the series name and date range below
        ' replace anything it may have put there.
        FillHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)


        If Comp_CompanyDateType = DateType Then
            Lbl_Header5.Text = "From : " & ConvertTodate3(CDate(ReportFilters(1))) & " To : " & ConvertTodate3(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        tmpLineCnt = 1

        ' Each record becomes one ListView row. reportAbort is checked at the top of each pass so
        ' the load can be stopped partway; the recordset is closed before leaving.
        Do While Rsmast.EOF = False
            If reportAbort = True Then Rsmast.Close() : Exit Sub
            ' Shows the percentage of records handled. tmpLineCnt starts at 1, so with 50 records
            ' the bar reads 2 on the first row and 100 on the last.
            PrgressBar.Value = CInt(tmpLineCnt / Rsmast.RecordCount * 100)
            tmpLineCnt = tmpLineCnt + 1
            ' Every slot is cleared each pass. Most cells are written only when their field is not
            ' null, so without this a null field would show the previous row's value.
            MastArr(0) = "" : MastArr(1) = "" : MastArr(2) = "" : MastArr(3) = "" : MastArr(4) = ""
            MastArr(5) = "" : MastArr(6) = "" : MastArr(7) = "" : MastArr(8) = "" : MastArr(9) = ""
            For idxClear As Integer = 10 To UBound(MastArr) : MastArr(idxClear) = "" : Next
            Dim mqty As Double = 0
            Dim aqty As Double = 0
            Dim sqty As Double = 0
            Dim amount As Double = 0
            ' x is the index of the next cell to fill. It is also the column index, which the
            ' footer totals are keyed on.
            Dim x As Double = 0

            ' On a voucher's first record, the date, number and party are filled, along with the
            ' tax number and material centre if chosen. oldvchcode is also increased, making it
            ' the 1-based ordinal of this voucher in the list.
            If lngCurVchCode <> Rsmast.Fields.Item("vchcode").Value Then
                oldvchcode = oldvchcode + 1

                If Comp_CompanyDateType = DateType Then
                    If Not IsDBNull(Rsmast.Fields.Item("dated").Value) Then MastArr(0) = ConvertTodate3(Rsmast.Fields.Item("dated").Value)

                Else
                    If Not IsDBNull(Rsmast.Fields.Item("dated").Value) Then MastArr(0) = Format(Rsmast.Fields.Item("dated").Value, "dd-MM-yyyy")

                End If
                If Not IsDBNull(Rsmast.Fields.Item("vchno").Value) Then MastArr(1) = Trim(Rsmast.Fields.Item("vchno").Value)

                If Not IsDBNull(Rsmast.Fields.Item("partyName").Value) Then MastArr(2) = Rsmast.Fields.Item("partyName").Value Else MastArr(2) = ""
                x = 3
                If ReportFilters(6) = "Y" Then

                    If Not IsDBNull(Rsmast.Fields.Item("gstno").Value) Then
                        MastArr(x) = Rsmast.Fields.Item("gstno").Value
                        x = x + 1
                    Else
                        MastArr(x) = ""
                        x = x + 1
                    End If
                End If
                If ReportFilters(4) = "Y" Then
                    If IsDBNull(Rsmast.Fields.Item("MC").Value) Then
                        MastArr(x) = ""
                        x = x + 1
                    Else
                        ' The material centre code from tran1.v2 is passed to MasterCode2Name to
                        ' get the cell text.
                        MastArr(x) = MasterCode2Name((Rsmast.Fields.Item("MC").Value))
                        x = x + 1
                    End If
                End If
            Else
                MastArr(0) = ""
                MastArr(1) = ""
                MastArr(2) = ""
                x = 3
                If ReportFilters(6) = "Y" Then
                    MastArr(x) = " "
                    x = x + 1
                End If
                If ReportFilters(4) = "Y" Then
                    MastArr(x) = " "
                    x = x + 1
                End If
            End If

            ' Updated after the heading decision so the next record is compared with this voucher.
            lngCurVchCode = Rsmast.Fields.Item("vchcode").Value

            ' On a cancelled voucher's row, this cell shows the '0' selected in the second half of
            ' the query.
            If Not IsDBNull(Rsmast.Fields.Item("itemName").Value) Then MastArr(x) = Rsmast.Fields.Item("itemName").Value
            x = x + 1


            If Not IsDBNull(Rsmast.Fields.Item("amount").Value) Then
                amount = (Rsmast.Fields.Item("amount").Value)
            End If

            If MainQty Then

                If Not IsDBNull(Rsmast.Fields.Item("mqty").Value) Then
                    mqty = Rsmast.Fields.Item("mqty").Value
                End If
                ' The quantity cell is always written, as 0 when the field is null, and formatted
                ' with QtyDecimal places.
                MastArr(x) = ConvertNum2DisplayForm((mqty), QtyDecimal)
                ' A blank footer entry is seeded with 0 first, because CDbl of empty text would
                ' throw. The running sum is rounded to 2 places. For example, a total of 12.5 plus
                ' a line of 3.25 gives 15.75.
                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                Throw_Total_Footer(x) = ConvertDecimals(CDbl(Throw_Total_Footer(x)) + mqty, 2)
                x = x + 1

                If Not IsDBNull(Rsmast.Fields.Item("munit").Value) Then MastArr(x) = Rsmast.Fields.Item("munit").Value
                x = x + 1
                If ReportFilters(5) = "Y" Then
                    ' Prices use the company currency decimals, while the footer sums above always
                    ' round to 2.
                    If Not IsDBNull(Rsmast.Fields.Item("mprice").Value) Then MastArr(x) = ConvertDecimals((Rsmast.Fields.Item("mprice").Value), cmpCurrencyDecimal)
                    x = x + 1
                End If


            End If
            ' The alternate block uses the same layout and totalling as the main block, reading
            ' aqty, aunit and aprice.
            If AltQty Then
                If Not IsDBNull(Rsmast.Fields.Item("aqty").Value) Then
                    aqty = Rsmast.Fields.Item("aqty").Value
                End If
                MastArr(x) = ConvertNum2DisplayForm((aqty), QtyDecimal)

                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                Throw_Total_Footer(x) = ConvertDecimals(CDbl(Throw_Total_Footer(x)) + aqty, 2)
                x = x + 1

                If Not IsDBNull(Rsmast.Fields.Item("aunit").Value) Then MastArr(x) = Rsmast.Fields.Item("aunit").Value
                x = x + 1
                If ReportFilters(5) = "Y" Then
                    If Not IsDBNull(Rsmast.Fields.Item("aprice").Value) Then MastArr(x) = ConvertDecimals((Rsmast.Fields.Item("aprice").Value), cmpCurrencyDecimal)
                    x = x + 1
                End If

            End If
            ' The sub block follows the same pattern with sqty, sunit and sprice.
            If SubQty Then
                If Not IsDBNull(Rsmast.Fields.Item("sqty").Value) Then
                    sqty = Rsmast.Fields.Item("sqty").Value
                End If
                MastArr(x) = ConvertNum2DisplayForm((sqty), QtyDecimal)

                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                Throw_Total_Footer(x) = ConvertDecimals(CDbl(Throw_Total_Footer(x)) + sqty, 2)
                x = x + 1
                If Not IsDBNull(Rsmast.Fields.Item("sunit").Value) Then MastArr(x) = Rsmast.Fields.Item("sunit").Value
                x = x + 1
                If ReportFilters(5) = "Y" Then
                    If Not IsDBNull(Rsmast.Fields.Item("sprice").Value) Then MastArr(x) = ConvertDecimals((Rsmast.Fields.Item("sprice").Value), cmpCurrencyDecimal)
                    x = x + 1
                End If

            End If

            ' Example: tax number on, material centre off, main units only and prices on give Date
            ' 0, Vch No 1, Party 2, GST 3, Item 4, Qty 5, Unit 6, Price 7, Amount 8. Footer totals
            ' then land in Throw_Total_Footer(5) and (8). Cancelled voucher rows add 0 to each.
            If ReportFilters(5) = "Y" Then
                MastArr(x) = ConvertDecimals(amount, cmpCurrencyDecimal)
                If Len(Trim(Throw_Total_Footer(x))) = 0 Then Throw_Total_Footer(x) = 0
                Throw_Total_Footer(x) = ConvertDecimals(CDbl(Throw_Total_Footer(x)) + amount, 2)
                x = x + 1
            End If
            ' Optional field values come from the voucher's vchotherinfo row, with one extra query
            ' per listed row. op1 to op20 fill the next twenty cells in order, whatever OptFld is.
            ' If there is no such row, those cells stay blank.
            If ReportFilters(7) = "Y" Then
                PrefixSql = "select * from vchotherinfo where vchcode=" & Rsmast.Fields.Item("vchcode").Value & ""
                Dim rsprefix As New ADODB.Recordset
                rsprefix = RunSqlQueryReturn(PrefixSql, 1)
                If rsprefix.RecordCount > 0 Then
                    If Not IsDBNull(rsprefix.Fields.Item("op1").Value) Then MastArr(x) = rsprefix.Fields.Item("op1").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op2").Value) Then MastArr(x) = rsprefix.Fields.Item("op2").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op3").Value) Then MastArr(x) = rsprefix.Fields.Item("op3").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op4").Value) Then MastArr(x) = rsprefix.Fields.Item("op4").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op5").Value) Then MastArr(x) = rsprefix.Fields.Item("op5").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op6").Value) Then MastArr(x) = rsprefix.Fields.Item("op6").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op7").Value) Then MastArr(x) = rsprefix.Fields.Item("op7").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op8").Value) Then MastArr(x) = rsprefix.Fields.Item("op8").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op9").Value) Then MastArr(x) = rsprefix.Fields.Item("op9").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op10").Value) Then MastArr(x) = rsprefix.Fields.Item("op10").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op11").Value) Then MastArr(x) = rsprefix.Fields.Item("op11").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op12").Value) Then MastArr(x) = rsprefix.Fields.Item("op12").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op13").Value) Then MastArr(x) = rsprefix.Fields.Item("op13").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op14").Value) Then MastArr(x) = rsprefix.Fields.Item("op14").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op15").Value) Then MastArr(x) = rsprefix.Fields.Item("op15").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op16").Value) Then MastArr(x) = rsprefix.Fields.Item("op16").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op17").Value) Then MastArr(x) = rsprefix.Fields.Item("op17").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op18").Value) Then MastArr(x) = rsprefix.Fields.Item("op18").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op19").Value) Then MastArr(x) = rsprefix.Fields.Item("op19").Value
                    x = x + 1
                    If Not IsDBNull(rsprefix.Fields.Item("op20").Value) Then MastArr(x) = rsprefix.Fields.Item("op20").Value
                    x = x + 1
                End If
                rsprefix.Close()
            End If
            ' MastArr(0) becomes the item text and the remaining slots its subitems.
            Dim MastListItem As New ListViewItem(MastArr)


            ' The Tag packs vchcode, series code, voucher type 29, this voucher's ordinal and the
            ' total voucher count, each followed by a semicolon. For the 3rd of 40 vouchers, with
            ' vchcode 1234 in series 56, it reads "1234;56;29;3;40;".
            MastListItem.Tag = (Rsmast.Fields.Item("Vchcode").Value & ";" & Rsmast.Fields.Item("SeriesCode").Value & ";" & 29 & ";" & oldvchcode & ";" & totalentrycount & ";")
            ' Rows whose voucher has V40 equal to 0 are coloured maroon, but only when the
            ' approval filter is "N".
            If ReportFilters(8) = "N" And Rsmast.Fields.Item("approval").Value = 0 Then
                MastListItem.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(MastListItem)
            Rsmast.MoveNext()

        Loop
        Rsmast.Close()

        ' Sets the same flags as the early exit: the load is marked finished, reportAbort is left
        ' True, and the progress bar is hidden.
        tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()


    End Sub
End Class
