' Builds the purchase quotation statement in a ListView: one row per quotation item line (voucher
' type 27, method 1) showing ordered, cleared and pending quantities, optionally followed by one
' row per adjustment (method 2) made against the same reference. loadPurchaseQuotationpara first
' lays out the columns from the filter flags and inventory settings. It then assembles one SQL
' query whose WHERE clauses follow the account, item, series, machine and bin filters, and walks
' the result, filling a string array cell by cell in exactly the order the columns were added.
' Column totals build up in the caller's Throw_Total_Footer array, indexed by the same column
' position. AppGlobals.reportAbort is polled on every record so the fill can be stopped, and
' QuoteColumnName bracket-quotes the caller-chosen party name column before it goes into the
' query.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Partial Public Class QuotationRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0–2 account scope (mode, group name, account or category
    ''' name), 3–5 item scope, 6–8 machine scope, 9–11 bin scope, 12 series name, 13–14 from and to
    ''' dates, 15 the master1 column that supplies the party name, 16 unit mode ("All" shows main,
    ''' alternate and sub units), 17 price and amount, 18 adjustment rows, 19 pending filter, 20
    ''' parameters, 22 salesmen. The labels, list, footer array and ReportReload are all written
    ''' back to the caller.
    ''' </summary>
    Sub loadPurchaseQuotationpara(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList _
                                       , ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label _
                                       , ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                       , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label _
                                       , ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String _
                                       , ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        ' Dates go through FormatTDateTran only when the company's date type equals this constant;
        ' any other date type is shown with a plain dd-MM-yyyy format.
        Const MiddleDistYear As String = CompanyDateTypeAD
        Dim GrpPara As ConfigurationInfo.udtInvParameterSetting
        Dim tString As String
        Dim rsTemp As Recordset
        Dim MasterItemGrpCode As Double = -1
        Dim ConfigGrpCode As Double = -1
        Dim udtConfigMaster As New MasterConfig.udtMasterItemGrp
        Dim ParGrpCode As Long = -1
        Dim ReportRowcount As Integer
        Dim EleString() As String

        ' When refresh is ticked, a call that finds ReportReload already True does not rebuild the
        ' list. It raises the abort flag, hides the progress bar and returns, so the rows already
        ' shown stay in place. Every full run sets ReportReload to True below, so the caller must
        ' clear it to force a rebuild while refresh is ticked.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents processes pending window messages, so the hidden progress bar repaints
            ' before control goes back to the caller.
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so a second call made while refresh is ticked takes the early exit
        ' above.
        ReportReload = True
        LableHading.Text = "Purchase Quotation Statements"
        ' Items and columns are both cleared because the column set depends on this run's filters
        ' and settings and may differ from the previous report.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The loops below add onto whatever Throw_Total_Footer already holds at each column index,
        ' so the state these calls leave it in decides the footer sums.
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' ParGrpCode selects which item-group parameter configuration supplies the parameter
        ' captions and count. For ONE it is the parent group of the master named in
        ' ReportFilters(2), looked up as type 6. For GROUP it is the group named in
        ' ReportFilters(1), looked up as type 5. Any other mode leaves it at -1.
        If ReportFilters(0) = "ONE" Then
            ParGrpCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
        ElseIf ReportFilters(0) = "GROUP" Then
            ParGrpCode = MasterData.MasterName2Code(ReportFilters(1), 5, 0)
        End If
        ' If the loaded group configuration is marked as following groups, the group-specific code
        ' is dropped and -1 is used. ALL, SELECTED and CATEGORY also force -1 on the next line,
        ' whatever the group lookup returned.
        udtConfigMaster = MCFG.LoadItemGrpMaster(ParGrpCode)
        If udtConfigMaster.ParameterConfigType = MasterConfig.Global_ConfigType.ConfigAsPerGroups Then
            ParGrpCode = -1
        End If
        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then ParGrpCode = -1
        ' GrpPara.SrNo then decides how many parameter columns, from 1 to 5, are added here. The
        ' row builders below use the same value to decide how many parameter cells each row fills
        ' or skips.
        GrpPara = Configuration.LoadConfigParameter(ParGrpCode)
        ' Column order here is the contract for every row: each cell is placed by a running index
        ' that steps through the same conditions in the same order. Adding, removing or reordering
        ' a column therefore means changing the data row and adjustment row builders in step.
        ' Example with unit mode not "All", no salesmen, no parameters and prices on: Date, Vch.
        ' No., Party, Item, Unit, Qty., Cleared Qty, Pending Qty, Price and Amount take indices
        ' 0–9.
        MastList.Columns.Add("Date", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
        ' NumberOfSaleman selects one, two or three salesman columns; any other value adds none,
        ' and both row builders skip salesman cells under the same tests.
        If ReportFilters(22) = "Y" Then
            If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
            End If
            If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
            End If
            If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                MastList.Columns.Add("Saleman1", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 2", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Saleman 3", 100, HorizontalAlignment.Left)
            End If
        End If
        ' Captions come from GrpPara; an SrNo outside 1–5 adds no parameter columns.
        If ReportFilters(20) = "Y" Then
            If GrpPara.SrNo = 1 Then
                MastList.Columns.Add("P1(" + GrpPara.ParaCaption1 + ")", 100, HorizontalAlignment.Left)
            ElseIf GrpPara.SrNo = 2 Then
                MastList.Columns.Add("P1(" + GrpPara.ParaCaption1 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" + GrpPara.ParaCaption2 + ")", 100, HorizontalAlignment.Left)
            ElseIf GrpPara.SrNo = 3 Then
                MastList.Columns.Add("P1(" + GrpPara.ParaCaption1 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" + GrpPara.ParaCaption2 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" + GrpPara.ParaCaption3 + ")", 100, HorizontalAlignment.Left)
            ElseIf GrpPara.SrNo = 4 Then
                MastList.Columns.Add("P1(" + GrpPara.ParaCaption1 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" + GrpPara.ParaCaption2 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" + GrpPara.ParaCaption3 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" + GrpPara.ParaCaption4 + ")", 100, HorizontalAlignment.Left)
            ElseIf GrpPara.SrNo = 5 Then
                MastList.Columns.Add("P1(" + GrpPara.ParaCaption1 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" + GrpPara.ParaCaption2 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" + GrpPara.ParaCaption3 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" + GrpPara.ParaCaption4 + ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" + GrpPara.ParaCaption5 + ")", 100, HorizontalAlignment.Left)
            End If
        End If
        ' In "All" mode each enabled unit gets a four-column block (unit name, quantity, cleared,
        ' pending) plus a price column when prices are on, and one Amount column closes the set
        ' even when prices are off. In any other mode there is a single unit block, and Price and
        ' Amount appear only with prices on.
        If ReportFilters(16) = "All" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(17) = "Y" Then MastList.Columns.Add("Main Price", 100, HorizontalAlignment.Right)
            If InventorySettings.AltUnit Then
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then MastList.Columns.Add("Alt. Price", 100, HorizontalAlignment.Right)
            End If
            If InventorySettings.SubUnit Then
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(17) = "Y" Then MastList.Columns.Add("Sub. Price", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add(" Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(17) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Adjustment columns come after every quantity column. Quotation rows leave them blank and
        ' adjustment rows fill only these, so their positions equal the number of columns added
        ' before them.
        If ReportFilters(18) = "Y" Then
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
            If ReportFilters(16) = "All" Then
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                If InventorySettings.AltUnit Then MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                If InventorySettings.SubUnit Then MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If
            If ReportFilters(17) = "Y" Then MastList.Columns.Add("Adj. Amt.", 100, HorizontalAlignment.Right)
        End If
        ' Header texts are set apart from the query filters. For account mode SELECTED none of the
        ' branches matches, so Lbl_Header4 keeps whatever text it already had.
        Lbl_Header2.Text = "Unit : " & ReportFilters(16) & ""
        If ReportFilters(0) = "ALL" Then Lbl_Header4.Text = "All Accounts" _
                    Else If ReportFilters(0) = "GROUP" Then Lbl_Header4.Text = "Group Name : " & ReportFilters(1) _
                    Else If ReportFilters(0) = "ONE" Then Lbl_Header4.Text = "Account Name : " & ReportFilters(2) _
                    Else If ReportFilters(0) = "CATEGORY" Then Lbl_Header4.Text = "Category Name : " & ReportFilters(2)

        ' Any MC mode other than ALL or GROUP, SELECTED included, is labelled with the single MC
        ' name from ReportFilters(8).
        If ReportFilters(6) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters(7)
        Else
            Lbl_Header5.Text = "MC Name : " & ReportFilters(8)
        End If

        ' Any bin mode other than ALL or Under MC is labelled with the bin name from
        ' ReportFilters(11). This label is set even when bins are disabled and the bin filter is
        ' not applied.
        If ReportFilters(9) = "ALL" Then
            Lbl_Header3.Text = "All Bin"
        ElseIf ReportFilters(9) = "Under MC" Then
            Lbl_Header3.Text = "Under MC Name : " & ReportFilters(10)
        Else
            Lbl_Header3.Text = "Bin Name : " & ReportFilters(11)
        End If

        ' EleString holds one row's cell texts by column index. At most 4 fixed + 3 salesman + 5
        ' parameter + 16 unit (three blocks of five plus Amount) + 6 adjustment = 34 columns can
        ' exist, so blanking indices 0–33 for each row covers every cell a row can use.
        ReDim EleString(50)
        ' tempCode holds the voucher number of the last shown line, so date, number and party
        ' print only on the first shown line of each voucher. The query's ordering by vchno keeps
        ' a voucher's lines together for this.
        Dim tempCode As String = ""
        Dim tmpItem As String = ""
        Dim tmpUnit As String = ""
        Dim tmpQty As Double = 0
        Dim tmpAmount As Double = 0
        Dim showData As Boolean = False
        ' Each result row is one quotation item line, and the lookups run as correlated
        ' subqueries: voucher series comes from tran1, and the item name and unit names come from
        ' master1.
        tString = " select dated,duedate,vchcode,vchtype,vchno,refcode,refno,amount,rectype,"
        ' The party name column is chosen by ReportFilters(15) and goes through QuoteColumnName,
        ' because it is spliced in as an identifier and not as a value.
        tString = tString & "bincode,mccode,itemsrno, itemcode, (select  " & QuoteColumnName(CStr(ReportFilters(15))) & "  from master1 as m where m.code=VchItemRef.partycode) as partyName"
        tString = tString & ",(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series, "
        tString = tString & " (select name from master1 as m where m.code=VchItemRef.itemcode) as itemName, "
        tString = tString & "  para1, para2, para3, para4, para5, "
        ' The three salesman names come from tran2 fields v84, v85 and v86 of the tran2 line
        ' matching this line's serial number, item and voucher. A missing tran2 line gives NULL,
        ' which the builders leave blank.
        tString = tString & "(select name from master1 where code in "
        tString = tString & " (select v84 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman1,"
        tString = tString & "(select name from master1 where code in "
        tString = tString & " (select v85 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman2,"
        tString = tString & "(select name from master1 where code in "
        tString = tString & " (select v86 from tran2 as t where t.srno=VchItemRef.ItemSrNo and t.mastercode1=VchItemRef.itemcode and t.vchcode=VchItemRef.vchcode  )) as saleman3,"
        ' mq, aq and sq total each unit's quantity over the whole voucher; the row builders read
        ' the per-line mainqty, altqty and subqty instead.
        tString = tString & " (select sum(mainqty) from vchitemref as v where v.vchcode=vchitemref.vchcode) as mq,"
        tString = tString & " (select sum(altqty) from vchitemref as v where v.vchcode=vchitemref.vchcode) as aq,"
        tString = tString & " (select sum(subqty) from vchitemref as v where v.vchcode=vchitemref.vchcode) as sq,"
        ' For this line's RefCode within the report dates, the Adj columns sum only method 2 rows,
        ' while the Pend columns sum every row with that RefCode, including the quotation line
        ' when it shares it. The builders show Adj negated as Cleared and Pend as Pending. For
        ' example, if a line of 100 has one method 2 row stored as -40, Cleared shows 40 and
        ' Pending 60. Both sums are NULL when no row qualifies.
        tString = tString & " mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & " ) as mainAdj, "
        tString = tString & " (select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & " ) as mainPend, "
        ' Unit names are resolved through the item master: v1 for the main unit, v4 for the
        ' alternate unit and v8 for the sub unit.
        tString = tString & " (select name from master1 where code in(select v1 from master1 as m where m.Code=vchitemref.itemcode)) as mUnit, "
        tString = tString & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & " ) as altAdj,  "
        tString = tString & " (select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & " ) as altPend, "
        tString = tString & " (select name from master1 where code in(select v4 from master1 as m where m.Code=vchitemref.itemcode)) as aUnit, "
        tString = tString & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2 and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & " ) as subAdj, "
        tString = tString & " (select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & " ) as subPend, "
        tString = tString & " (select name from master1 where code in(select v8 from master1 as m where m.Code=vchitemref.itemcode)) as sUnit "

        ' Every optional condition below ends with "and", and the fixed voucher type 27 and method
        ' 1 test closes the chain. Each filter can therefore be added or skipped on its own, and a
        ' new filter must keep the same trailing "and".
        tString = tString & " from VchItemRef where "
        ' The series name is turned into a code (type 26) and matched through tran1; the literal
        ' "--All Series--" skips this filter.
        If ReportFilters(12) <> "--All Series--" Then
            tString = tString & " vchcode in (select vchcode from tran1 where seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(12), 26) & ") and "
        End If
        If ReportFilters(3) = "ALL" Then
            tString = tString & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            ' -1 is placed after the returned group list inside IN, so that text must end with a
            ' separator or be empty. An empty selection then becomes IN (-1).
            tString = tString & " itemcode in (select code from master1 where parentgrp in (" & SelectedGroupList(ReportFilters(4)) & "-1)) and  "
        ElseIf ReportFilters(3) = "ONE" Then
            ' ONE resolves the item name to a single code (type 6); CATEGORY resolves the name in
            ' the same filter slot to a category code (type 121) and matches items through
            ' mastercategory.
            tString = tString & " itemcode = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0) & " and "
        ElseIf ReportFilters(3) = "SELECTED" Then
            ' SELECTED splices in the comma list already held in AppGlobals.TempSelectedItem
            ' exactly as stored.
            tString = tString & " itemcode in ( " & AppGlobals.TempSelectedItem & ") and  "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            tString = tString & " itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 121, 0) & ")) and "
        End If
        If ReportFilters(0) = "ALL" Then
            tString = tString & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' Account filters are limited to mastertype 2. ONE matches by name or alias, with
            ' single quotes doubled so the name stays inside its SQL literal.
            tString = tString & " partycode in (select code from master1 where mastertype=2 and parentgrp in (" & SelectedAccountGroupList(ReportFilters(1), False) & "-1)) and "
        ElseIf ReportFilters(0) = "ONE" Then
            tString = tString & " partycode in (select code from master1 where  mastertype=2  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) and "
        ElseIf ReportFilters(0) = "SELECTED" Then
            tString = tString & " partycode in (" & AppGlobals.TempSelectedAccount & ") and "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' Account categories resolve with type 101, unlike the item category filter above,
            ' which uses 121.
            tString = tString & " partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")) and "
        End If
        ' Bin and under-MC conditions are added only when bins are enabled in inventory settings.
        ' Bin mode ONE matches a bin code (type 130), and Under MC matches an MC code (type 11).
        If InventorySettings.EnableBin Then
            If ReportFilters(9) = "ALL" Then tString = tString & "" _
                Else If ReportFilters(9) = "Under MC" Then tString = tString & " mccode = " & MasterData.MasterName2Code(ReportFilters(10), 11, 0) & " and  " _
                Else If ReportFilters(9) = "ONE" Then tString = tString & " Bincode = " & MasterData.MasterName2Code(ReportFilters(11), 130, 0) & " and  "
        End If
        ' Machine filters are limited to mastertype 11. GROUP uses the same trailing -1 list
        ' pattern as the item and account groups, and ONE matches by name or alias with quotes
        ' doubled.
        If ReportFilters(6) = "ALL" Then
            tString = tString & ""
        ElseIf ReportFilters(6) = "GROUP" Then
            tString = tString & " mccode in (select code from master1 where mastertype=11 and parentgrp in (" & SelectedMachineGroup(ReportFilters(7)) & "-1)) and "
        ElseIf ReportFilters(6) = "ONE" Then
            tString = tString & " mccode in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) and "
        ElseIf ReportFilters(6) = "SELECTED" Then
            tString = tString & " mccode in (" & AppGlobals.TempSelectedMC & ") and "
        End If
        tString = tString & " vchtype=27 and method =1"
        ' Both ends of the date range are inclusive, and the same bounds limit the cleared and
        ' pending sums in the select list.
        tString = tString & " and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & "   "
        ' Ordering by voucher number keeps a voucher's lines adjacent for the tempCode grouping;
        ' within a voucher, lines appear by item code.
        tString = tString & " order by vchno,itemcode "
        rsTemp = New Recordset
        ' The progress value divides by this recordset's RecordCount, so the query must return a
        ' recordset that reports its row count.
        rsTemp = QueryExecutor.RunSqlQueryReturn(tString, 1)
        i = 1
        Do While rsTemp.EOF = False
            ' The abort flag is checked before each record. The method never sets it to False, so
            ' it must be cleared before the call or the loop stops at the first record. On abort,
            ' the rows added so far stay in the list and the progress bar stays visible.
            If AppGlobals.reportAbort = True Then
                rsTemp.Close()
                Exit Sub
            End If
            ' i starts at 1 and is raised after use, so the bar reaches 100 on the last record;
            ' for example, record 25 of 50 sets 50.
            PrgressBar.Value = (i / rsTemp.RecordCount) * 100
            i = i + 1
            ' Cells are reset for each record because a cell skipped by a NULL check would
            ' otherwise keep the previous row's text.
            EleString(0) = ""
            EleString(1) = ""
            EleString(2) = ""
            EleString(3) = ""
            EleString(4) = ""
            EleString(5) = ""
            EleString(6) = ""
            EleString(7) = ""
            EleString(8) = ""
            EleString(9) = ""
            EleString(10) = ""
            EleString(11) = ""
            EleString(12) = ""
            EleString(13) = ""
            EleString(14) = ""
            EleString(15) = ""
            EleString(16) = ""
            EleString(17) = ""
            EleString(18) = ""
            EleString(19) = ""
            EleString(20) = ""
            EleString(21) = ""
            EleString(22) = ""
            EleString(23) = ""
            EleString(24) = ""
            EleString(25) = ""
            EleString(26) = ""
            EleString(27) = ""
            EleString(28) = ""
            EleString(29) = ""
            EleString(30) = ""
            EleString(31) = ""
            EleString(32) = ""
            EleString(33) = ""
            ReportRowcount = 0
            tmpQty = 0
            tmpAmount = 0
            ' tmpAmount takes the cleared sum and tmpQty the pending sum; each stays 0 when its
            ' subquery returns NULL.
            If IsDBNull(rsTemp.Fields("mainAdj").Value) = False Then tmpAmount = rsTemp.Fields("mainAdj").Value
            If IsDBNull(rsTemp.Fields("mainPend").Value) = False Then tmpQty = rsTemp.Fields("mainPend").Value
            showData = False
            ' ReportFilters(19) = "N" shows every line. Any other value hides lines whose pending
            ' sum is 0 or less, including lines with no pending sum at all. Hidden lines also skip
            ' their adjustment rows and leave tempCode unchanged.
            If ReportFilters(19) = "N" Then
                showData = True
            Else
                If tmpQty > 0 Then showData = True
            End If
            If showData = True Then
                ' A line whose voucher number matches the last shown line gets blank date, number
                ' and party cells, but the index still moves past all three.
                If tempCode <> rsTemp.Fields("vchno").Value Then
                    If AppGlobals.Comp_CompanyDateType = MiddleDistYear Then
                        EleString(ReportRowcount) = FormatTDateTran(rsTemp.Fields("dated").Value)
                    Else
                        EleString(ReportRowcount) = VB.Format((rsTemp.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    ReportRowcount = ReportRowcount + 1

                    ' The voucher number is trimmed for display, while tempCode below stores the
                    ' untrimmed field value used in the comparison above.
                    EleString(ReportRowcount) = Trim(rsTemp.Fields("vchno").Value)
                    ReportRowcount = ReportRowcount + 1
                    EleString(ReportRowcount) = rsTemp.Fields("partyName").Value
                    ReportRowcount = ReportRowcount + 1
                Else
                    EleString(ReportRowcount) = ""
                    ReportRowcount = ReportRowcount + 1
                    EleString(ReportRowcount) = ""
                    ReportRowcount = ReportRowcount + 1
                    EleString(ReportRowcount) = ""
                    ReportRowcount = ReportRowcount + 1
                End If
                tempCode = rsTemp.Fields("vchno").Value
                EleString(ReportRowcount) = rsTemp.Fields("itemName").Value
                ReportRowcount = ReportRowcount + 1
                ' A NULL salesman name leaves its cell blank, but the index still advances, so
                ' later cells stay under their own columns.
                If ReportFilters(22) = "Y" Then
                    If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                        If IsDBNull(rsTemp.Fields("saleman1").Value) = False Then EleString(ReportRowcount) = rsTemp.Fields("saleman1").Value
                        ReportRowcount = ReportRowcount + 1
                    End If
                    If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                        If IsDBNull(rsTemp.Fields("saleman1").Value) = False Then EleString(ReportRowcount) = rsTemp.Fields("saleman1").Value
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("saleman2").Value) = False Then EleString(ReportRowcount) = rsTemp.Fields("saleman2").Value
                        ReportRowcount = ReportRowcount + 1
                    End If
                    If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                        If IsDBNull(rsTemp.Fields("saleman1").Value) = False Then EleString(ReportRowcount) = rsTemp.Fields("saleman1").Value
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("saleman2").Value) = False Then EleString(ReportRowcount) = rsTemp.Fields("saleman2").Value
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("saleman3").Value) = False Then EleString(ReportRowcount) = rsTemp.Fields("saleman3").Value
                        ReportRowcount = ReportRowcount + 1
                    End If
                End If

                ' Parameter cells show names looked up from the codes in para1 to para5, one for
                ' each column added for SrNo.
                If ReportFilters(20) = "Y" Then
                    If GrpPara.SrNo = 1 Then
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                        ReportRowcount = ReportRowcount + 1
                    ElseIf GrpPara.SrNo = 2 Then
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                        ReportRowcount = ReportRowcount + 1
                    ElseIf GrpPara.SrNo = 3 Then
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                        ReportRowcount = ReportRowcount + 1
                    ElseIf GrpPara.SrNo = 4 Then
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para4").Value)
                        ReportRowcount = ReportRowcount + 1
                    ElseIf GrpPara.SrNo = 5 Then
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para4").Value)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = MasterData.MasterParameterCode2Name(rsTemp.Fields("para5").Value)
                        ReportRowcount = ReportRowcount + 1
                    End If
                End If
                ' Each quantity cell also adds into Throw_Total_Footer at the same index. A blank
                ' footer entry is seeded with 0 first, because CDbl of an empty string would
                ' throw. Footer entries stay as text passed through TwoDecimalPlaces after each
                ' addition.
                If ReportFilters(16) = "All" Then
                    EleString(ReportRowcount) = rsTemp.Fields("mUnit").Value
                    ReportRowcount = ReportRowcount + 1
                    EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("mainqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                    Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("mainqty").Value), 2)
                    ReportRowcount = ReportRowcount + 1
                    ' Cleared shows the negated adjustment sum. When the sum is NULL, the cell and
                    ' its footer are left untouched, but the index still moves past them.
                    If IsDBNull(rsTemp.Fields("mainAdj").Value) = False Then
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("mainAdj").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("mainAdj").Value * -1), 2)
                    End If
                    ReportRowcount = ReportRowcount + 1
                    If IsDBNull(rsTemp.Fields("mainPend").Value) = False Then
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("mainPend").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("mainPend").Value), 2)
                    End If
                    ReportRowcount = ReportRowcount + 1
                    ' Unit price is the line amount divided by the quantity in that same unit; for
                    ' example, an amount of 1500 over 100 main units gives 15.
                    If ReportFilters(17) = "Y" Then
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("amount").Value / rsTemp.Fields("mainqty").Value, 2)
                        ReportRowcount = ReportRowcount + 1
                    End If
                    ' The alternate and sub unit blocks repeat the main block's pattern of unit
                    ' name, quantity, cleared, pending and optional price, each with its own
                    ' footer totals. They are added only when the matching inventory setting is
                    ' on, mirroring the columns.
                    If InventorySettings.AltUnit Then
                        EleString(ReportRowcount) = rsTemp.Fields("aUnit").Value
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("altqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("altqty").Value), 2)
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("altAdj").Value) = False Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("altAdj").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                            Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("altAdj").Value * -1), 2)
                        End If
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("altPend").Value) = False Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("altPend").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                            Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("altPend").Value), 2)
                        End If
                        ReportRowcount = ReportRowcount + 1
                        If ReportFilters(17) = "Y" Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("amount").Value / rsTemp.Fields("altqty").Value, 2)
                            ReportRowcount = ReportRowcount + 1
                        End If
                    End If
                    If InventorySettings.SubUnit Then
                        EleString(ReportRowcount) = rsTemp.Fields("sUnit").Value
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("subqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("subqty").Value), 2)
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("subAdj").Value) = False Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("subAdj").Value * -1, 2)
                            ' This sub-unit cleared total uses Val in place of the blank check.
                            ' Val of an empty string is 0, so the running total starts the same
                            ' way as the other columns.
                            Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(Val(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("subAdj").Value * -1), 2)
                        End If
                        ReportRowcount = ReportRowcount + 1
                        If IsDBNull(rsTemp.Fields("subPend").Value) = False Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("subPend").Value, 2)
                            If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                            Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("subPend").Value), 2)
                        End If
                        ReportRowcount = ReportRowcount + 1
                        If ReportFilters(17) = "Y" Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("amount").Value / rsTemp.Fields("subqty").Value, 2)
                            ReportRowcount = ReportRowcount + 1
                        End If
                    End If
                    ' The Amount cell shows the raw field value, while the footer adds it through
                    ' TwoDecimalPlaces.
                    EleString(ReportRowcount) = rsTemp.Fields("amount").Value
                    If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                    Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("amount").Value), 2)
                    ReportRowcount = ReportRowcount + 1
                Else
                    ' Single-unit mode uses the main unit fields only. Price and Amount are filled
                    ' only when prices are on, matching the columns added for this mode.
                    EleString(ReportRowcount) = rsTemp.Fields("mUnit").Value
                    ReportRowcount = ReportRowcount + 1
                    EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("mainqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                    Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("mainqty").Value), 2)
                    ReportRowcount = ReportRowcount + 1
                    If IsDBNull(rsTemp.Fields("mainAdj").Value) = False Then
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("mainAdj").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("mainAdj").Value * -1), 2)
                    End If
                    ReportRowcount = ReportRowcount + 1
                    If IsDBNull(rsTemp.Fields("mainPend").Value) = False Then
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("mainPend").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("mainPend").Value), 2)
                    End If
                    ReportRowcount = ReportRowcount + 1
                    If ReportFilters(17) = "Y" Then
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("amount").Value / rsTemp.Fields("mainqty").Value, 2)
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp.Fields("amount").Value, 2)
                        If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                        Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp.Fields("amount").Value), 2)
                        ReportRowcount = ReportRowcount + 1
                    End If
                End If
                ' The item is built from the whole 51-slot array; slots beyond the columns added
                ' are not shown.
                Dim Item As New ListViewItem(EleString)
                ' When nothing is cleared (tmpAmount 0), the tag holds only voucher code, series
                ' and type. Otherwise it starts with "PurchaseQuotationdet" and carries party,
                ' item, MC and bin names, voucher code, the date range, filters 15–17, rectype and
                ' filter 20. Each field is followed by ';', so positions are fixed and the first
                ' token tells the two shapes apart.
                If tmpAmount = 0 Then
                    Item.Tag = rsTemp.Fields("vchcode").Value & ";" & rsTemp.Fields("series").Value & ";" & rsTemp.Fields("vchtype").Value & ";"
                Else
                    Item.Tag = "PurchaseQuotationdet;" & rsTemp.Fields("partyName").Value & ";" & rsTemp.Fields("itemName").Value & ";" & MasterData.MasterCode2Name(rsTemp.Fields("mccode").Value) & ";" & MasterData.MasterCode2Name(rsTemp.Fields("bincode").Value) & ";" & rsTemp.Fields("vchcode").Value & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(15) & ";" & ReportFilters(16) & ";" & ReportFilters(17) & ";" & rsTemp.Fields("rectype").Value & ";" & ReportFilters(20) & ";"
                End If
                MastList.Items.Add(Item)
                ' For each shown line, a second query fetches the method 2 rows against the line's
                ' RefCode within the report dates. Each result becomes an extra row beneath that
                ' line, so this costs one query for each shown line.
                If ReportFilters(18) = "Y" Then
                    ' These rows use only dated, vchtype, the three per-row quantities and amount.
                    ' The Adj sums selected here, unlike those in the main query, are not limited
                    ' to the report dates.
                    tString = "select dated,vchtype,vchcode, mainqty,(select sum(mainqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2) as mainAdj, "
                    tString = tString & " altqty,(select sum(altqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2) as altAdj,"
                    tString = tString & " subqty,(select sum(subqty) from vchitemref as m where m.RefCode =vchitemref.RefCode and method=2) as subAdj,"
                    tString = tString & " amount,narration  from VchItemRef where RefCode =" & rsTemp.Fields("refcode").Value & " and method =2 "
                    tString = tString & "  and dated>=" & CDate(ReportFilters(13)).ToSqlDateString(0, False) & "  and dated<=" & CDate(ReportFilters(14)).ToSqlDateString(0, False) & ""
                    Dim rsTemp1 As Recordset = New Recordset
                    rsTemp1 = QueryExecutor.RunSqlQueryReturn(tString, 1)
                    Do While rsTemp1.EOF = False
                        ' An abort during the detail rows closes both open recordsets before
                        ' returning.
                        If AppGlobals.reportAbort = True Then
                            rsTemp1.Close()
                            rsTemp.Close()
                            Exit Sub
                        End If
                        EleString(0) = ""
                        EleString(1) = ""
                        EleString(2) = ""
                        EleString(3) = ""
                        EleString(4) = ""
                        EleString(5) = ""
                        EleString(6) = ""
                        EleString(7) = ""
                        EleString(8) = ""
                        EleString(9) = ""
                        EleString(10) = ""
                        EleString(11) = ""
                        EleString(12) = ""
                        EleString(13) = ""
                        EleString(14) = ""
                        EleString(15) = ""
                        EleString(16) = ""
                        EleString(17) = ""
                        EleString(18) = ""
                        EleString(19) = ""
                        EleString(20) = ""
                        EleString(21) = ""
                        EleString(22) = ""
                        EleString(23) = ""
                        EleString(24) = ""
                        EleString(25) = ""
                        EleString(26) = ""
                        EleString(27) = ""
                        EleString(28) = ""
                        EleString(29) = ""
                        EleString(30) = ""
                        EleString(31) = ""
                        EleString(32) = ""
                        EleString(33) = ""
                        ReportRowcount = 0
                        ' The first four cells (date, number, party, item) stay blank. The
                        ' salesman, parameter and unit cells are then passed in the same order as
                        ' the columns, so the adjustment values land exactly under the adjustment
                        ' columns.
                        EleString(ReportRowcount) = ""
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = ""
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = ""
                        ReportRowcount = ReportRowcount + 1
                        EleString(ReportRowcount) = ""
                        ReportRowcount = ReportRowcount + 1
                        If ReportFilters(22) = "Y" Then
                            If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                            End If
                            If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                            End If
                            If MAXFN.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                            End If
                        End If
                        If ReportFilters(20) = "Y" Then
                            ' Parameter cells are skipped by jumping the index by SrNo; they are
                            ' already blank from the reset above.
                            If GrpPara.SrNo >= 1 And GrpPara.SrNo <= 5 Then ReportRowcount = ReportRowcount + GrpPara.SrNo
                        End If

                        ' Unit blocks are walked cell by cell only to keep the index in step with
                        ' the quotation columns; every cell stays blank.
                        If ReportFilters(16) = "All" Then
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            If ReportFilters(17) = "Y" Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                            End If
                            If InventorySettings.AltUnit Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                If ReportFilters(17) = "Y" Then
                                    EleString(ReportRowcount) = ""
                                    ReportRowcount = ReportRowcount + 1
                                End If
                            End If
                            If InventorySettings.SubUnit Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                If ReportFilters(17) = "Y" Then
                                    EleString(ReportRowcount) = ""
                                    ReportRowcount = ReportRowcount + 1
                                End If
                            End If
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                        Else
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            EleString(ReportRowcount) = ""
                            ReportRowcount = ReportRowcount + 1
                            If ReportFilters(17) = "Y" Then
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                                EleString(ReportRowcount) = ""
                                ReportRowcount = ReportRowcount + 1
                            End If
                        End If
                        ' The adjustment date uses the same company date-type choice as the
                        ' quotation rows.
                        If AppGlobals.Comp_CompanyDateType = MiddleDistYear Then
                            EleString(ReportRowcount) = FormatTDateTran(rsTemp1.Fields("dated").Value)
                        Else
                            EleString(ReportRowcount) = VB.Format((rsTemp1.Fields("dated").Value), "dd-MM-yyyy")
                        End If
                        ReportRowcount = ReportRowcount + 1
                        ' Adj. By shows the short name of the adjusting voucher's type.
                        EleString(ReportRowcount) = MasterData.Vchtype2ShortName(rsTemp1.Fields("vchtype").Value)
                        ReportRowcount = ReportRowcount + 1
                        ' Adjusted quantities are negated for display and for the footer, so
                        ' adjustments stored as negative show as positive values. In "All" mode
                        ' there is one cell for each enabled unit; otherwise only the main
                        ' quantity is shown.
                        If ReportFilters(16) = "All" Then
                            If IsDBNull(rsTemp1.Fields("mainqty").Value) = False Then
                                EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp1.Fields("mainqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                                Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp1.Fields("mainqty").Value * -1), 2)
                            End If
                            ReportRowcount = ReportRowcount + 1
                            If InventorySettings.AltUnit Then
                                If IsDBNull(rsTemp1.Fields("altqty").Value) = False Then
                                    EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp1.Fields("altqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                                    Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp1.Fields("altqty").Value * -1), 2)
                                End If
                                ReportRowcount = ReportRowcount + 1
                            End If
                            If InventorySettings.SubUnit Then
                                If IsDBNull(rsTemp1.Fields("subqty").Value) = False Then
                                    EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp1.Fields("subqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                                    Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp1.Fields("subqty").Value * -1), 2)
                                End If
                                ReportRowcount = ReportRowcount + 1
                            End If
                        Else
                            If IsDBNull(rsTemp1.Fields("mainqty").Value) = False Then
                                EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp1.Fields("mainqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                                Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp1.Fields("mainqty").Value * -1), 2)
                            End If
                            ReportRowcount = ReportRowcount + 1
                        End If
                        ' The adjustment amount is negated the same way and totalled under Adj.
                        ' Amt. only when prices are on, matching the column.
                        If ReportFilters(17) = "Y" Then
                            EleString(ReportRowcount) = TwoDecimalPlaces(rsTemp1.Fields("amount").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(ReportRowcount))) = 0 Then Throw_Total_Footer(ReportRowcount) = 0
                            Throw_Total_Footer(ReportRowcount) = TwoDecimalPlaces(CDbl(Throw_Total_Footer(ReportRowcount)) + CDbl(rsTemp1.Fields("amount").Value * -1), 2)
                            ReportRowcount = ReportRowcount + 1
                        End If
                        ' Adjustment rows take the parent line's voucher code, series and type for
                        ' their tag, not the adjusting voucher's, so the tag points at the
                        ' quotation voucher.
                        Item = New ListViewItem(EleString)
                        Item.Tag = rsTemp.Fields("vchcode").Value & ";" & rsTemp.Fields("series").Value & ";" & rsTemp.Fields("vchtype").Value & ";"
                        MastList.Items.Add(Item)
                        rsTemp1.MoveNext()
                    Loop
                    rsTemp1.Close()
                End If
            End If
            ' The cursor advances for hidden lines too, so the progress count covers every fetched
            ' record.
            rsTemp.MoveNext()
        Loop
        rsTemp.Close()
        ' Details view, grid lines and full-row select are applied only after a full run; an
        ' aborted run returns before reaching them.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The flag is left True on completion, the same state the early exit sets, so the next run
        ' needs it cleared before its loop can proceed.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps the trimmed name in square brackets and doubles any ']' inside, so the whole text is
    ''' read as one identifier. For example, "Print Name" becomes [Print Name] and a]b becomes
    ''' [a]]b].
    ''' </summary>
    Private Function QuoteColumnName(ByVal columnName As String) As String
        Return "[" & Replace(Trim(columnName), "]", "]]") & "]"
    End Function

End Class
