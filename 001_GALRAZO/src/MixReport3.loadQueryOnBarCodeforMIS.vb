' Lists every stock movement recorded for one barcode between a start date and an end date in a
' ListView, with quantity in, quantity out and a running balance. It can show one unit (main,
' alternate or sub) or all three side by side, and can add price and amount columns. When the
' refresh checkbox and the ReportReload flag are both set, a call only ends the progress state.
' Otherwise it rebuilds the columns, composes one SQL statement from the ReportFilters entries,
' and walks the rows in date and voucher order. Each listed row adds into Throw_Total_Footer at
' its own column index and rewrites the header and footer labels, so those labels describe the
' last row read. AppGlobals.reportAbort is polled in the loop and set to True on exit, so rows are
' listed only when the caller has it False on entry.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by index: 0 and 1 to 2 pick the item filter and its names, 3 to 5 the
    ''' MC filter, 6 to 8 the bin filter, 9 the end date, 10 the master1 column used for the item
    ''' name, 11 the unit mode, 13 whether price and amount columns appear ("Y"), 14 the barcode and
    ''' 15 the start date. Option Strict Off lets the String elements be compared and passed where
    ''' dates and numbers are expected.
    ''' </summary>
    Public Sub loadQueryOnBarCodeforMIS(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim RowCounter As Integer
        Dim VchTypeFilter As String
        ' Both conditions are needed for the short path. ReportReload is set to True further down
        ' on every full build, so any call after a build that finds the checkbox ticked ends here.
        If RefreshReport.Checked = True And ReportReload = True Then

            ' Only the end-of-report state is applied here: both global flags are raised and the
            ' progress bar is hidden. The list, the columns and the labels keep what the previous
            ' build put there.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()

        Else

            ' Setting the ByRef flag before the build means the caller's variable already reads
            ' True when this call returns, which routes the next call with RefreshReport checked
            ' to the short path.
            ReportReload = True

            LableHading.Text = "Query On BarCode No."

            ' Columns are cleared as well as items, because the column set depends on
            ' ReportFilters(11) and ReportFilters(13) and can differ from the previous build.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The labels and the totals array are handed over before any total is accumulated into
            ' Throw_Total_Footer in the loop below.
            Call blank_Footer_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The two exclusion lists differ only in type 39. With the job-work transfer setting
            ' on, vouchers of type 39 stay in the report; with it off, they are left out.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                VchTypeFilter = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            Call blank_Footer_Label(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim Para1_, Para2_, Para3_, Para4_, Para5_ As Boolean

            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                Para1_ = True
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                Para1_ = True
                Para2_ = True
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                Para1_ = True
                Para2_ = True
                Para3_ = True
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                Para1_ = True
                Para2_ = True
                Para3_ = True
                Para4_ = True
            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                Para1_ = True
                Para2_ = True
                Para3_ = True
                Para4_ = True
                Para5_ = True
            End If

            ' These five text columns take indices 0 to 4. The loop writes date, voucher type,
            ' voucher number, item name and party into the same five slots, in the same order.
            MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 100, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 150, Windows.Forms.HorizontalAlignment.Left)

            ' Each unit block is ordered price, qty in, amount in, qty out, amount out, daily
            ' balance. Price and the two amounts appear only with ReportFilters(13) = "Y". That
            ' gives 23 columns in "All" mode with prices, 14 without, 11 in single-unit mode with
            ' prices and 8 without. The loop writes values in this same order, so its running
            ' index always equals the column index.
            If ReportFilters(11) = "All" Then

                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Trans. Main Price", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Qty. In", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Main Amount In", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Qty. Out", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Main Amount Out", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Main Daily Bal.", 100, Windows.Forms.HorizontalAlignment.Right)

                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Trans. Alt. Price", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Qty. In", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Alt. Amount In", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Qty. Out", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Alt. Amount Out", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt. Daily Bal.", 100, Windows.Forms.HorizontalAlignment.Right)

                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Trans. Sub Price", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Qty. In", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Sub Amount In", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Qty. Out", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Sub Amount Out", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Daily Bal.", 100, Windows.Forms.HorizontalAlignment.Right)
            Else
                ' Any value of ReportFilters(11) other than "All" gets one unit block. The SQL
                ' below reads its quantity as qty1 for "Main", "Alternate" and "Sub" alike.
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Trans. Price", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. In", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Amount In", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Qty. Out", 100, Windows.Forms.HorizontalAlignment.Right)
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Amount Out", 100, Windows.Forms.HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Daily Bal.", 100, Windows.Forms.HorizontalAlignment.Right)
            End If

            MastList.View = Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called after the full column set exists and before any row is added.
            Call Show_ReportFormats("QueryOnBarCode", MastList)

            Lbl_Header2.Text = "BarCode No. : " & ReportFilters(14)


            ' This MC text stays in Lbl_Header5 only when no row is processed, because each loop
            ' pass overwrites the label with the opening balance.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            ' Holds 41 slots, of which the widest layout uses indices 0 to 22. The whole array is
            ' passed to the ListViewItem, so slots beyond the last column are carried but not
            ' shown.
            Dim AllListData(40) As String
            Dim TotalRate As Double
            Dim TotalCLAmt As Double
            Dim TotalOPAmt As Double
            Dim OldItem_Code As Long
            Dim TotalOPMCQty As Double
            Dim TotalOPACQty As Double
            Dim TotalOPSCQty As Double

            Dim TotalOPbalAmt As Double
            Dim TotalOPMCbalAmt As Double
            Dim TotalOPACbalAmt As Double
            Dim TotalOPSCbalAmt As Double

            ' Each running balance has a value and a first-row flag, and the names are not
            ' parallel. O/OV: O is the value, OV the flag. OMC/OVMC: OMC is the flag, OVMC the
            ' value. OAC/OVAC: OVAC is the flag. OSC/OVSC: OVSC is the flag.
            Dim TotalOPCUMSum As Double
            Dim O As Double
            Dim OV As Integer
            Dim TotalOPMCCUMSum As Double
            Dim OMC As Integer
            Dim OVMC As Double
            Dim TotalOPACCUMSum As Double
            Dim OAC As Double
            Dim OVAC As Integer
            Dim TotalOPSCCUMSum As Double
            Dim OSC As Double
            Dim OVSC As Integer
            Dim Sno As Integer
            Dim ssql As String


            TotalRate = 0
            TotalCLAmt = 0
            TotalOPAmt = 0

            OldItem_Code = -1

            TotalOPMCQty = 0
            TotalOPACQty = 0
            TotalOPSCQty = 0

            TotalOPbalAmt = 0
            TotalOPMCbalAmt = 0
            TotalOPACbalAmt = 0
            TotalOPSCbalAmt = 0

            TotalOPCUMSum = 0
            O = 0
            OV = 0

            TotalOPMCCUMSum = 0
            OMC = 0
            OVMC = 0

            TotalOPACCUMSum = 0
            OAC = 0
            OVAC = 0

            TotalOPSCCUMSum = 0
            OSC = 0
            OVSC = 0


            ' The item name comes from whatever master1 column ReportFilters(10) names, inserted
            ' as SQL text, so it must be a valid column name. The party name is looked up through
            ' the voucher's v1 code in tran1, and the series comes from tran1 too.
            ssql = "select vchdate,itemcode,vchtype,vchcode,vchno,bcn,(select " & ReportFilters(10) & " from master1 as m where m.code=itemparameterdetails.itemcode)as Iname,"
            ssql = ssql & "(select Name from master1 where code=(select v1 from tran1 where vchcode=itemparameterdetails.vchcode)) as party,(select seriescode from tran1 as t where t.vchcode=itemparameterdetails.vchcode) as series,"

            ' Each opening-balance subquery sums the chosen quantity for the same item and barcode
            ' over all dates strictly before the start date. It is evaluated per row, so every row
            ' carries its own opening figure.
            If ReportFilters(11) = "All" Then
                ' All three units are fetched under separate aliases (mqty1/aqty1/sqty1), and unit
                ' names are resolved from the item's v1, v4 and v8 master fields.
                ssql = ssql & " mainqty as mqty1,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as munit, altqty as aqty1,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as aunit, subqty as sqty1,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as sunit" & _
                "  ,(select sum(mainqty)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  mopbal  ,(select sum(altqty)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  aopbal  ,(select sum(subqty)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  sopbal "
            ElseIf ReportFilters(11) = "Main" Then
                ' The single-unit branches all use the aliases qty1, unit and opbal. That lets the
                ' loop read one set of fields whichever unit is chosen; only the source column and
                ' the unit field (v1, v4 or v8) differ.
                ssql = ssql & " mainqty as qty1,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as unit" & _
                "  ,(select sum(mainqty)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  opbal "

            ElseIf ReportFilters(11) = "Alternate" Then
                ssql = ssql & " altqty as qty1,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as unit" & _
                "  ,(select sum(altqty)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  opbal "

            ElseIf ReportFilters(11) = "Sub" Then
                ssql = ssql & " subqty as qty1,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as unit" & _
                "  ,(select sum(subqty)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  opbal "
            End If

            ' The opening amount is the sum of v5 before the start date, added in every unit mode.
            ssql = ssql & _
                "  ,(select sum(v5)  from itemparameterdetails as i where i.itemcode = itemparameterdetails.itemcode  and i.bcn = itemparameterdetails.bcn   and vchdate < " & _
                GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & ") as  opamt "

            ' v5 is the row's amount. para1 to para5 are read later to describe the row's
            ' parameters in Lbl_Header3.
            ssql = ssql & " ,v5 as amt,para1,para2,para3,para4,para5"
            ssql = ssql & " from itemparameterdetails "

            ' Rows must pass the voucher type list and must not belong to a voucher matched by the
            ' tran2 subquery. The barcode must match exactly, with single quotes doubled so the
            ' literal stays intact, and the date must fall between the start and end dates
            ' inclusive.
            If ReportFilters(9) = Format(AppGlobals.Comp_FYBegin, "dd-MM-yyyy") Then
                ssql = ssql & "  where " & VchTypeFilter & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and bcn = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "' " & _
                    " and vchdate>=" & GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & "  and vchdate<=" & GetDateString_Ref(CDate(ReportFilters(9)), 0, False) & ""
            Else
                ssql = ssql & "  where " & VchTypeFilter & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and bcn = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "' " & _
                    " and vchdate>=" & GetDateString_Ref(CDate(ReportFilters(15)), 0, False) & " and vchdate<=" & GetDateString_Ref(CDate(ReportFilters(9)), 0, False) & ""
            End If


            ' The item filter mode in ReportFilters(0) adds at most one clause; "ALL" adds
            ' nothing.
            If ReportFilters(0) = "ALL" Then
                ssql = ssql & ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' The code list is placed directly before -1. The text returned by
                ' GetItemGroupCodes must therefore be empty or end in a comma, and an empty result
                ' still gives the valid list "(-1)".
                ssql = ssql & " and  itemcode in (select code from master1 where parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1))"

            ElseIf ReportFilters(0) = "ONE" Then
                ssql = ssql & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6) & ""

            ElseIf ReportFilters(0) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is inserted as raw SQL, so it must already hold a
                ' non-empty comma-separated list of item codes.
                ssql = ssql & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "

            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' Items are matched through the mastercategory link table against the code of the
                ' category named in ReportFilters(2).
                ssql = ssql & " and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121) & "))"
            End If

            ' The bin clauses are added only when bins are enabled; otherwise ReportFilters(6) to
            ' (8) are ignored.
            If InventorySettings.EnableBin = True Then
                If ReportFilters(6) = "ALL" Then
                    ssql = ssql & ""
                ElseIf ReportFilters(6) = "Under MC" Then
                    ssql = ssql & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(7), 11) & " "
                ElseIf ReportFilters(6) = "ONE" Then
                    ssql = ssql & " and Bincode = " & MasterData.MasterName2Code(ReportFilters(8), 130) & " "
                End If
            End If


            If ReportFilters(3) = "ALL" Then
                ssql = ssql & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' The same trailing -1 rule as the item group filter applies to the text returned
                ' by GetMCGroupCodes.
                ssql = ssql & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                ' An MC row is matched on either its name or its alias, with quotes doubled in
                ' both comparisons.
                ssql = ssql & " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
            ElseIf ReportFilters(3) = "SELECTED" Then
                ' AppGlobals.TempSelectedMC must hold a non-empty comma-separated code list, as it
                ' goes into the SQL as is.
                ssql = ssql & " and mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
            End If

            ' The running balances add each row to the previous one, so this date-then-voucher
            ' order is what makes the daily balance column read chronologically.
            ssql = ssql & " order by vchdate,vchcode"


            Dim pmrs As New ADODB.Recordset

            pmrs = QueryExecutor.RunSqlQueryReturn(ssql, 1)

            RowCounter = 1

            If pmrs.RecordCount > 0 Then

                ' Worked out once, before the loop, from the first row's item code, the end date
                ' and the barcode. Every closing-balance footer written in the loop shows this
                ' same amount.
                TotalCLAmt = MasterData.ItemParamCostingValueWithoutMC(pmrs("itemcode").Value, CDate(ReportFilters(9)), 0, "", "", "", "", "", 0, "", ReportFilters(14), "", "", "", "", "", "", "", "")

                While Not pmrs.EOF

                    ' Checked once per row. Because this method also sets the flag to True when it
                    ' finishes, nothing is listed unless the flag is False when the loop starts.
                    If AppGlobals.reportAbort = True Then
                        Exit While
                    End If

                    ' RowCounter starts at 1 and is raised after use, so with 3 rows the bar shows
                    ' CInt(33.3) = 33, then 67, then 100.
                    PrgressBar.Value = CInt(RowCounter / pmrs.RecordCount * 100)
                    RowCounter = RowCounter + 1


                    Dim SrNo As Integer
                    ' Only slots 0 to 15 are blanked. The unit blocks below write every slot they
                    ' cover, either a value or an empty string, so the wider "All" layout still
                    ' gets fresh values in each row.
                    AllListData(0) = ""
                    AllListData(1) = ""
                    AllListData(2) = ""
                    AllListData(3) = ""
                    AllListData(4) = ""
                    AllListData(5) = ""
                    AllListData(6) = ""
                    AllListData(7) = ""
                    AllListData(8) = ""

                    AllListData(9) = ""
                    AllListData(10) = ""
                    AllListData(11) = ""
                    AllListData(12) = ""
                    AllListData(13) = ""
                    AllListData(14) = ""
                    AllListData(15) = ""

                    ' The amount is taken as a magnitude. For example, v5 = -200 gives 200, and
                    ' the quantity's sign alone decides whether it lands in the In or the Out
                    ' amount column.
                    TotalRate = 0

                    If IsDBNull(pmrs("amt").Value) = False Then
                        TotalRate = pmrs("amt").Value
                        If TotalRate < 0 Then
                            TotalRate = TotalRate * -1
                        End If
                    End If

                    ' A null opening amount keeps the value from the previous row instead of
                    ' resetting it to zero.
                    If IsDBNull(pmrs("opamt").Value) = False Then

                        TotalOPAmt = pmrs("opamt").Value
                        If TotalOPAmt < 0 Then
                            TotalOPAmt = TotalOPAmt * -1
                        End If
                    End If


                    ' The opening balances are refreshed from each row's subquery. In "All" mode
                    ' the FormatAmount result is converted back to Double on assignment.
                    If ReportFilters(11) = "All" Then

                        If IsDBNull(pmrs("mopbal").Value) = False Then
                            TotalOPMCbalAmt = FormatAmount(pmrs("mopbal").Value, 2)
                        End If
                        If IsDBNull(pmrs("aopbal").Value) = False Then
                            TotalOPACbalAmt = FormatAmount(pmrs("aopbal").Value, 2)
                        End If
                        If IsDBNull(pmrs("sopbal").Value) = False Then
                            TotalOPSCbalAmt = FormatAmount(pmrs("sopbal").Value, 2)
                        End If

                    Else
                        If IsDBNull(pmrs("opbal").Value) = False Then
                            TotalOPbalAmt = pmrs("opbal").Value
                        End If
                    End If

                    ' From here SrNo is the column index for the next value. Each write is
                    ' followed by an increment, so skipped cells are written as "" to keep later
                    ' values under the right columns.
                    SrNo = 0

                    ' Rows with voucher type 0 are never listed; the Else branch below uses them
                    ' to set the opening balance instead.
                    If pmrs("vchtype").Value <> 0 Then

                        ' The date uses the company date format when that setting matches, and
                        ' dd-MM-yyyy otherwise.
                        If AppGlobals.Comp_CompanyDateType = CompanyDateFormatType Then
                            AllListData(SrNo) = FormatCompanyDate(pmrs("vchdate").Value) 'vchdate
                        Else
                            AllListData(SrNo) = Format((pmrs("vchdate").Value), "dd-MM-yyyy") 'vchdate
                        End If
                        SrNo = SrNo + 1

                        OldItem_Code = pmrs("itemcode").Value
                        AllListData(SrNo) = MasterData.Vchtype2LongName(pmrs("vchtype").Value)
                        SrNo = SrNo + 1

                        AllListData(SrNo) = pmrs("vchno").Value
                        SrNo = SrNo + 1

                        AllListData(SrNo) = pmrs("Iname").Value
                        SrNo = SrNo + 1

                        AllListData(SrNo) = pmrs("party").Value
                        SrNo = SrNo + 1

                        If ReportFilters(11) = "All" Then

                            ' The price is the amount divided by the quantity, with the sign
                            ' flipped when the quantity is not positive so the price shows as
                            ' positive. For example, an amount of 200 with mqty1 = -4 gives 200 /
                            ' -4 * -1 = 50.
                            If ReportFilters(13) = "Y" Then
                                If pmrs("mqty1").Value > 0 Then
                                    AllListData(SrNo) = FormatAmount(TotalRate / pmrs("mqty1").Value, 2)
                                    SrNo = SrNo + 1
                                Else
                                    AllListData(SrNo) = FormatAmount((TotalRate / CDbl(pmrs("mqty1").Value) * -1), 2)
                                    SrNo = SrNo + 1
                                End If
                            End If

                            ' A positive quantity fills the In quantity cell and, with prices on,
                            ' the In amount cell. Each value is added to Throw_Total_Footer at the
                            ' same index, which starts at 0 when blank. With Option Strict Off,
                            ' the String plus Double sum is numeric, for example "12.50" + 3 =
                            ' 15.5, and the formatted result is stored back as text.
                            If pmrs("mqty1").Value > 0 Then
                                AllListData(SrNo) = FormatAmount(pmrs("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("mqty1").Value), 2)

                                SrNo = SrNo + 1

                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If

                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1

                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If

                            ' A negative quantity fills the Out cells with its magnitude. For
                            ' example, -4 shows as 4 and adds 4 to that column's total. A quantity
                            ' of exactly 0 leaves both the In and the Out cells blank.
                            If pmrs("mqty1").Value < 0 Then
                                AllListData(SrNo) = FormatAmount((pmrs("mqty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("mqty1").Value) * -1, 2)
                                SrNo = SrNo + 1

                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If

                            ' The first listed row starts the running balance from the opening
                            ' balance, and later rows add to it. For example, an opening of 10
                            ' with rows of +5 and -3 shows 15, then 12. The final value is reused
                            ' as the closing balance in Lbl_Footer4.
                            If OMC = 0 Then
                                TotalOPMCCUMSum = TotalOPMCbalAmt + pmrs("mqty1").Value
                                OMC = 1
                            Else
                                OVMC = TotalOPMCCUMSum + pmrs("mqty1").Value
                                TotalOPMCCUMSum = OVMC
                            End If

                            AllListData(SrNo) = FormatAmount(TotalOPMCCUMSum, 2)

                            SrNo = SrNo + 1


                            ' The alternate unit repeats the main unit's pattern of price, In, Out
                            ' and running balance on aqty1, in the next six (or three) column
                            ' slots.
                            If ReportFilters(13) = "Y" Then

                                If pmrs("aqty1").Value > 0 Then
                                    AllListData(SrNo) = FormatAmount((TotalRate / pmrs("aqty1").Value), 2)
                                    SrNo = SrNo + 1
                                Else
                                    AllListData(SrNo) = FormatAmount((TotalRate / CDbl(pmrs("aqty1").Value) * -1), 2)
                                    SrNo = SrNo + 1
                                End If
                            End If

                            If pmrs("aqty1").Value > 0 Then
                                AllListData(SrNo) = FormatAmount(pmrs("aqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("aqty1").Value), 2)

                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If


                            If pmrs("aqty1").Value < 0 Then
                                AllListData(SrNo) = FormatAmount(pmrs("aqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("aqty1").Value) * -1, 2)
                                SrNo = SrNo + 1


                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If

                            ' OVAC is the first-row flag here and OAC the intermediate value.
                            If OVAC = 0 Then
                                TotalOPACCUMSum = TotalOPACbalAmt + pmrs("aqty1").Value
                                OVAC = 1
                            Else
                                OAC = TotalOPACCUMSum + pmrs("aqty1").Value
                                TotalOPACCUMSum = OAC
                            End If

                            AllListData(SrNo) = FormatAmount(TotalOPACCUMSum, 2)

                            SrNo = SrNo + 1

                            ' The sub unit repeats the same pattern on sqty1 and fills the last
                            ' block of columns.
                            If ReportFilters(13) = "Y" Then

                                If pmrs("sqty1").Value > 0 Then
                                    AllListData(SrNo) = FormatAmount((TotalRate / pmrs("sqty1").Value), 2)
                                    SrNo = SrNo + 1
                                Else
                                    AllListData(SrNo) = FormatAmount((TotalRate / CDbl(pmrs("sqty1").Value) * -1), 2)
                                    SrNo = SrNo + 1
                                End If
                            End If

                            If pmrs("sqty1").Value > 0 Then
                                AllListData(SrNo) = FormatAmount(pmrs("sqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("sqty1").Value), 2)

                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If

                            If pmrs("sqty1").Value < 0 Then
                                AllListData(SrNo) = FormatAmount(pmrs("sqty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("sqty1").Value) * -1, 2)
                                SrNo = SrNo + 1

                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If


                            ' OVSC is the first-row flag here and OSC the intermediate value.
                            If OVSC = 0 Then
                                TotalOPSCCUMSum = TotalOPSCbalAmt + pmrs("sqty1").Value
                                OVSC = 1
                            Else
                                OSC = TotalOPSCCUMSum + pmrs("sqty1").Value
                                TotalOPSCCUMSum = OSC
                            End If

                            AllListData(SrNo) = FormatAmount(TotalOPSCCUMSum, 2)
                            SrNo = SrNo + 1

                        Else

                            ' In single-unit mode, qty1 goes through the same price, In, Out and
                            ' running-balance steps, ending at index 7 without prices or 10 with
                            ' them.
                            If ReportFilters(13) = "Y" Then
                                If pmrs("qty1").Value > 0 Then
                                    AllListData(SrNo) = FormatAmount((TotalRate / pmrs("qty1").Value), 2)
                                    SrNo = SrNo + 1
                                Else
                                    AllListData(SrNo) = FormatAmount((TotalRate / CDbl(pmrs("qty1").Value) * -1), 2)
                                    SrNo = SrNo + 1
                                End If
                            End If

                            If pmrs("qty1").Value > 0 Then
                                AllListData(SrNo) = FormatAmount(pmrs("qty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("qty1").Value), 2)

                                SrNo = SrNo + 1

                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If

                            If pmrs("qty1").Value < 0 Then
                                AllListData(SrNo) = FormatAmount((pmrs("qty1").Value * -1), 2)
                                If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                    Throw_Total_Footer(SrNo) = 0
                                End If
                                Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + CDbl(pmrs("qty1").Value) * -1, 2)
                                SrNo = SrNo + 1


                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = FormatAmount(TotalRate, 2)
                                    If Len(Trim(Throw_Total_Footer(SrNo))) = 0 Then
                                        Throw_Total_Footer(SrNo) = 0
                                    End If
                                    Throw_Total_Footer(SrNo) = FormatAmount(Throw_Total_Footer(SrNo) + TotalRate, 2)
                                    SrNo = SrNo + 1
                                End If
                            Else
                                AllListData(SrNo) = ""
                                SrNo = SrNo + 1
                                If ReportFilters(13) = "Y" Then
                                    AllListData(SrNo) = ""
                                    SrNo = SrNo + 1
                                End If
                            End If

                            ' OV is the first-row flag and O the intermediate value. The first
                            ' listed row adds qty1 to TotalOPbalAmt, and each later row adds to
                            ' the previous balance.
                            If OV = 0 Then
                                TotalOPCUMSum = TotalOPbalAmt + pmrs("qty1").Value
                                OV = 1
                            Else
                                O = TotalOPCUMSum + pmrs("qty1").Value
                                TotalOPCUMSum = O
                            End If

                            AllListData(SrNo) = FormatAmount(TotalOPCUMSum, 2)
                            SrNo = SrNo + 1
                        End If

                        ' The whole 41-slot array becomes the item's text and subitems; only as
                        ' many show as there are columns.
                        Dim ListSt As New Windows.Forms.ListViewItem(AllListData)

                        If pmrs("vchtype").Value <> 0 Then
                            ' The row carries its voucher code, series code and voucher type
                            ' joined by semicolons, so the selected row can be traced back to its
                            ' voucher.
                            ListSt.Tag = pmrs("Vchcode").Value & ";" & pmrs("series").Value & ";" & pmrs("vchtype").Value
                        Else
                            ListSt.Tag = pmrs("Itemcode").Value & ";"
                        End If

                        MastList.Items.Add(ListSt)

                    Else

                        ' The quantity on a type-0 row replaces the opening balance values. If no
                        ' listed row has yet started a running balance, the next listed row builds
                        ' on this value. After that, it changes only the opening-balance text in
                        ' Lbl_Header5.
                        If ReportFilters(11) = "All" Then
                            TotalOPMCbalAmt = FormatAmount(pmrs("mqty1").Value, 2)
                            TotalOPACbalAmt = FormatAmount(pmrs("aqty1").Value, 2)
                            TotalOPSCbalAmt = FormatAmount(pmrs("sqty1").Value, 2)
                        Else
                            TotalOPbalAmt = FormatAmount(pmrs("qty1").Value, 2)
                        End If
                    End If

                    ' When the item's group has ParameterConfigType 0, the configuration stored
                    ' under item group -1 is used; otherwise the query uses the item's parent
                    ' group code.
                    If MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(pmrs("itemcode").Value)).ParameterConfigType = 0 Then
                        ssql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        ssql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & _
                                    MasterData.MasterCode2ParGrpCode(pmrs("itemcode").Value) & ")"
                    End If

                    Dim rsc As New ADODB.Recordset

                    rsc = QueryExecutor.RunSqlQueryReturn(ssql, 1)

                    ' Each configuration row rewrites Lbl_Header3 with the parameter captions p1
                    ' to p5 and the names of this row's para1 to para5. With several configuration
                    ' rows, the last one read decides the text.
                    While Not rsc.EOF

                        ' For the "ALL" and "SELECTED" item filters, the parameter count comes
                        ' from the global inventory setting; for other filters it comes from the
                        ' configuration row. A count outside 1 to 5 leaves the label unchanged.
                        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                            If InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then

                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value)
                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then

                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value)
                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then

                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value) & " , " & rsc("p3").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para3").Value)
                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then

                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value) & " , " & rsc("p3").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para3").Value) & " , " & rsc("p4").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para4").Value)
                            ElseIf InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then

                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value) & " , " & rsc("p3").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para3").Value) & " , " & rsc("p4").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para4").Value) & " , " & rsc("p5").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para5").Value)
                            End If
                        Else
                            If rsc("numberofparameter").Value = 1 Then
                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value)
                            ElseIf rsc("numberofparameter").Value = 2 Then
                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value)
                            ElseIf rsc("numberofparameter").Value = 3 Then
                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value) & " , " & rsc("p3").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para3").Value)
                            ElseIf rsc("numberofparameter").Value = 4 Then
                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value) & " , " & rsc("p3").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para3").Value) & " , " & rsc("p4").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para4").Value)
                            ElseIf rsc("numberofparameter").Value = 5 Then
                                Lbl_Header3.Text = rsc("p1").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para1").Value) & " , " & rsc("p2").Value & "=" & MasterData.MasterParameterCode2Name(pmrs("para2").Value) & " , " & rsc("p3").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para3").Value) & " , " & rsc("p4").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para4").Value) & " , " & rsc("p5").Value & " = " & MasterData.MasterParameterCode2Name(pmrs("para5").Value)
                            End If
                        End If

                        rsc.MoveNext()
                    End While
                    ' The configuration recordset is opened and closed once for every row of the
                    ' main recordset.
                    rsc.Close()

                    ' For "ONE", the unit names come from the current row, so the label follows
                    ' whichever row was read last. A "SELECTED" item filter matches none of these
                    ' cases and leaves the label as it was.
                    If ReportFilters(0) = "ALL" Then
                        Lbl_Header4.Text = "All Items"
                    ElseIf ReportFilters(0) = "GROUP" Then
                        Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
                    ElseIf ReportFilters(0) = "ONE" Then

                        If ReportFilters(11) = "All" Then
                            Lbl_Header4.Text = "Item Name : " & ReportFilters(2) & ", M.U(" & pmrs("munit").Value & "), A.U(" & pmrs("aunit").Value & "), S.U(" & pmrs("sunit").Value & ")"
                        Else
                            Lbl_Header4.Text = "Item Name : " & ReportFilters(2) & "(" & pmrs("unit").Value & ")"
                        End If

                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
                    End If


                    ' Both labels are rewritten on every row, so the final text shows the opening
                    ' balance and the running balance at the last row processed. The opening
                    ' amount shown is TotalOPAmt and the closing amount is the single TotalCLAmt
                    ' worked out before the loop.
                    If ReportFilters(11) = "All" Then
                        Lbl_Header5.Text = "Opn. Bal. : " & FormatAmount(TotalOPMCbalAmt, 2) & "(" & pmrs("munit").Value & "), " & FormatAmount(TotalOPACbalAmt, 2) & "(" & pmrs("aunit").Value & "), " & FormatAmount(TotalOPSCbalAmt, 2) & "(" & pmrs("sunit").Value & "), " & FormatAmount(TotalOPAmt, 2)
                        Lbl_Footer4.Text = "Cls. Bal. : " & FormatAmount(TotalOPMCCUMSum, 2) & "(" & pmrs("munit").Value & ")," & FormatAmount(TotalOPACCUMSum, 2) & "(" & pmrs("aunit").Value & ")," & FormatAmount(TotalOPSCCUMSum, 2) & "(" & pmrs("sunit").Value & "), " & FormatAmount(TotalCLAmt, 2)
                    Else
                        Lbl_Header5.Text = "Opening Balance : " & FormatAmount(TotalOPbalAmt, 2) & "(" & pmrs("unit").Value & "), " & FormatAmount(TotalOPAmt, 2)
                        Lbl_Footer4.Text = "Closing Balance : " & FormatAmount(TotalOPCUMSum, 2) & "(" & pmrs("unit").Value & "), " & FormatAmount(TotalCLAmt, 2)
                    End If


                    pmrs.MoveNext()
                End While
            End If
            ' Reached whether or not any row was returned or the loop was aborted, so the main
            ' recordset is closed on every path of the full build.
            pmrs.Close()

            ' The same flags as the short path are raised. With reportAbort now True, a later
            ' build lists nothing until something outside this method clears it.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True

            PrgressBar.Visible = False
            ' Lets the window process pending messages so the hidden bar and the filled list
            ' repaint before control returns.
            Windows.Forms.Application.DoEvents()


        End If
    End Sub

End Class
