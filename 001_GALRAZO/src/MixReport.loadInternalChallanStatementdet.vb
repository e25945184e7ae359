' Builds a two-level statement in a ListView for one item. Each reference row is a Method=1 row of
' vchitemref, and the Method=2 rows that share its refcode follow it, showing reference, adjusted
' and pending quantities per unit. ReportFilters chooses the item, dates, unit mode, date field,
' voucher number and whether parameter columns appear, and the inventory settings decide which
' unit groups Both mode shows. Columns are laid out first, then SQL fragments chosen per unit mode
' are spliced into two grouped queries, and each result row fills a reused string array that
' becomes one ListViewItem. Column totals build up in Throw_Total_Footer by column index, and both
' the early exit and the Send label hide the progress bar and set the shared tmpentercnt and
' reportAbort flags to True.
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position. 0 is the item name, 1 and 2 are the from and to dates,
    ''' and 3 is the master1 column spliced into the iname subquery. 4 is the unit mode (All, Both,
    ''' Main, Alternate or Sub), 5 is Due to filter on duedate instead of dated, 6 is the voucher
    ''' number that reference rows must carry, and 7 is Y to add parameter columns.
    ''' Throw_Total_Footer is indexed by list column and only added to here; a blank entry counts as
    ''' zero. ReportReload is ByRef so the flag set below reaches the caller.
    ''' </summary>
    Sub loadInternalChallanStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Every displayed date, in the header and on each row, goes through the same test: when
        ' the company date type equals this constant it is passed to Veto, otherwise it is
        ' formatted with an explicit dd-MM-yyyy pattern.
        Const YearDateFormat As String = CompanyDateTypeAD
        ' A one-based count of reference rows processed so far. It is reset to 1 before each
        ' reference loop and divided by RecordCount to drive the progress bar.
        Dim RowProgress As Long
        ' The inventory settings are read once at the start. Their AltUnit and SubUnit flags
        ' matter only in Both mode, where they decide which unit groups get columns, SQL fields
        ' and cells; those three places must keep agreeing.
        Dim Sitting As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Each pair holds an inner select-list fragment (the cmd name) and a matching outer
        ' aggregate fragment (the special name). The g pair feeds the reference query in the
        ' parameter branch, the 1 pair feeds the reference query in the plain branch, and the
        ' unmarked pair feeds the adjustment query in both branches.
        Dim parameter1cmd, parameter1special, parametergcmd, parametergspecial, parametercmd, parameterspecial As String
        ' Filter selects reference rows and BarFilter selects adjustment rows. Both are built once
        ' per pass, and BarFilter is later narrowed by refcode for each reference row.
        Dim Filter, BarFilter As String
        '-----------------New fields------------------
        parameter1cmd = ""
        parameter1special = ""
        parametergcmd = ""
        parametergspecial = ""
        parametercmd = ""
        parameterspecial = ""
        '--------------------------------------
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run before returning, so the hidden progress bar is
            ' repainted while the list keeps its previous contents.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Internal Challan Issue Statement Details"
        ' Items and columns are both removed before any column is added. The first column added
        ' below, Date, is therefore index 0, which the cell-filling code and the footer indexes
        ' rely on.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header and footer labels and the Throw_Total_Footer array are handed to
        ' SetHeaderFooter before any column or row exists, so the later writes to Lbl_Header2,
        ' Lbl_Header4 and the footer entries come after whatever that call sets.
        Call SetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call SetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        '----------------------------------------------------
        '-----------------Additional Parameter-------------------
        If ReportFilters(7) = "Y" Then
            Dim ItemGrp As MasterConfig.udtMasterItemGrp
            Dim ParaSql As String
            ' The item name from filter 0 is turned into a code, then into its parameter group
            ' code, and that group's record decides below which parameter configuration rows are
            ' read.
            ItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(0), 6, 0)))
            ' ParameterConfigType 0 reads the configuration stored under the fixed group code -1.
            ' Any other type reads the rows for the parentgrp of the item's own master1 row, so
            ' items can carry their group's parameter set.
            If ItemGrp.ParameterConfigType = 0 Then
                ParaSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            Else
                ParaSql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")"
            End If

            Dim Rs As New ADODB.Recordset
            ' Every row of this result runs the whole build below, columns included. If it returns
            ' no row, no column or item is added and control falls straight through to Send with
            ' an empty list. Rs also stays on its current row while the inner loops run, so the
            ' numberofparameter read for each data row matches the columns just added.
            Rs = QueryExecutor.RunSqlQueryReturn(ParaSql, 1)
            While Not Rs.EOF
                ' The first four columns are fixed at indexes 0 to 3, which is why every row fills
                ' RetData1 from i = 0 with the date, reference number, voucher number and voucher
                ' type before anything else.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
                ' A numberofparameter from 1 to 5 adds that many P columns, titled with the
                ' configured names p1 up to pn; any other value adds none. The cell-filling code
                ' applies the same test, so parameter cells stay under their headers and the unit
                ' groups start at index 4 plus that count.
                If Rs.Fields("numberofparameter").Value = 1 Then
                    MastList.Columns.Add("P1" & "(" & Rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rs.Fields("numberofparameter").Value = 2 Then
                    MastList.Columns.Add("P1" & "(" & Rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & Rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rs.Fields("numberofparameter").Value = 3 Then
                    MastList.Columns.Add("P1" & "(" & Rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & Rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & Rs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rs.Fields("numberofparameter").Value = 4 Then
                    MastList.Columns.Add("P1" & "(" & Rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & Rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & Rs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & Rs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                ElseIf Rs.Fields("numberofparameter").Value = 5 Then
                    MastList.Columns.Add("P1" & "(" & Rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2" & "(" & Rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3" & "(" & Rs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4" & "(" & Rs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5" & "(" & Rs.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                End If
                ' Each unit group is four columns: unit name, Ref. Qty., Adj. Qty and Pending Qty.
                ' All gives three groups (main, alternate, sub) for twelve columns. Both gives
                ' main and alternate when AltUnit is set, and a second main group plus sub when
                ' SubUnit is set, so both flags give sixteen columns. Every other mode gives one
                ' group headed Unit.
                If ReportFilters(4) = "All" Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                ElseIf ReportFilters(4) = "Both" Then
                    ' Main Unit can appear twice because the AltUnit and SubUnit blocks are
                    ' independent. The row code below writes the main quantity inside each block,
                    ' so the cells line up with both copies of the main group.
                    If Sitting.AltUnit = True Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If

                    If Sitting.SubUnit = True Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' Main, Alternate, Sub and any unrecognised mode all land here with one
                    ' four-column group. Only the three named modes get qty and unit fragments
                    ' further down; any other value leaves those fragments empty.
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
                ' Runs after every column for this pass exists, under the key
                ' InternalChallanStatementdet, so it is given the final column set rather than a
                ' partial one.
                Call SetListWidth("InternalChallanStatementdet", MastList)
                '---------------Fill Header--------------------------------
                If AppGlobals.Comp_CompanyDateType = YearDateFormat Then
                    Lbl_Header2.Text = "Date From : " & Veto(ReportFilters(1)) & " To : " & Veto(ReportFilters(2))
                Else
                    Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
                End If
                Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
                ' Reference rows (Filter) are Method=1 rows for this item and voucher number,
                ' restricted to rectype 44. Adjustment rows (BarFilter) are Method=2 rows for the
                ' same item with no voucher number or rectype test; they are narrowed by refcode
                ' per reference row later. Due tests duedate and any other value tests dated, and
                ' the two filters always use the same field and the same SQLdate range.
                If ReportFilters(5) = "Due" Then
                    ' Single quotes in the voucher number are doubled so the value stays inside
                    ' one SQL string literal. Appending an empty string first turns a Nothing
                    ' entry into empty text.
                    Filter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(6) & "", "'", "''") & "'" & "  and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (44) and V1.duedate>=" & SQLdate(ReportFilters(1), 0, False) & " and V1.duedate<= " & SQLdate(ReportFilters(2), 0, False) & "  "
                    BarFilter = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.duedate>=" & SQLdate(ReportFilters(1), 0, False) & " and V2.duedate<=" & SQLdate(ReportFilters(2), 0, False) & "  "
                Else
                    Filter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(6) & "", "'", "''") & "'" & "  and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.dated>=" & SQLdate(ReportFilters(1), 0, False) & " and V1.dated<= " & SQLdate(ReportFilters(2), 0, False) & "  "
                    BarFilter = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.dated>=" & SQLdate(ReportFilters(1), 0, False) & " and V2.dated<=" & SQLdate(ReportFilters(2), 0, False) & "  "
                End If

                ' The inner fragment aliases raw quantities as mqty1, aqty1 and sqty1 (or qty1 for
                ' one unit). The outer fragment sums them into mqty, aqty and sqty (or qty). It
                ' also names the unit from the master1 row whose code sits in v1 (munit), v4
                ' (aunit) or v8 (sub unit, sunit) of the item's own row with mastertype 6;
                ' single-unit modes alias the chosen one as unit. These aliases are exactly the
                ' field names the row code reads, so changing one side means changing the other.
                If ReportFilters(4) = "All" Then
                    parametergcmd = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                    parametergspecial = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf ReportFilters(4) = "Both" Then
                    If Sitting.AltUnit = True Then
                        parametergcmd = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                        parametergspecial = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                    End If

                    ' The sub fragment is appended only when AltUnit has already started the
                    ' string. With SubUnit alone the strings are rebuilt from scratch with main
                    ' and sub, which keeps the leading comma of each fragment correct.
                    If Sitting.SubUnit = True And Sitting.AltUnit = True Then
                        parametergcmd = parametergcmd & ",V1.SubQty as sqty1"
                        parametergspecial = parametergspecial & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    ElseIf Sitting.SubUnit = True Then
                        parametergcmd = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                        parametergspecial = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    End If
                ElseIf ReportFilters(4) = "Main" Then
                    parametergcmd = ",V1.MainQty as qty1"
                    parametergspecial = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(4) = "Alternate" Then
                    parametergcmd = ",V1.AltQty as qty1"
                    parametergspecial = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(4) = "Sub" Then
                    parametergcmd = ",V1.SubQty as qty1"
                    parametergspecial = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                End If


                ' The same choices are repeated against alias V2 for the adjustment query. The
                ' adjustment cells read the same field names (mqty, aunit, qty and so on), so both
                ' fragment sets must produce identical aliases.
                If ReportFilters(4) = "All" Then
                    parametercmd = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                    parameterspecial = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf ReportFilters(4) = "Both" Then
                    If Sitting.AltUnit = True Then
                        parametercmd = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                        parameterspecial = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                    End If

                    If Sitting.SubUnit = True And Sitting.AltUnit = True Then
                        parametercmd = parametercmd & ",V2.SubQty as sqty1"
                        parameterspecial = parameterspecial & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    ElseIf Sitting.SubUnit = True Then
                        parametercmd = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                        parameterspecial = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    End If
                ElseIf ReportFilters(4) = "Main" Then
                    parametercmd = ",V2.MainQty as qty1"
                    parameterspecial = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(4) = "Alternate" Then
                    parametercmd = ",V2.AltQty as qty1"
                    parameterspecial = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(4) = "Sub" Then
                    parametercmd = ",V2.SubQty as qty1"
                    parameterspecial = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                End If

                ' One buffer of 41 strings is reused for every row. ListViewItem takes one subitem
                ' per array element, and entries 0 to 37 are blanked before each row, so a cell
                ' this row skips does not show text left by the previous row.
                Dim RetData1(40) As String
                Dim Mlist As ListViewItem
                Dim i As Integer
                Dim fld12 As String
                ' The inner select picks the reference rows with the chosen raw quantity columns.
                ' The outer select groups them on every descriptive column, so rows sharing date,
                ' voucher, reference, parameters and party collapse into one line with summed
                ' quantities. It also adds the item name from the column named by filter 3, the
                ' party name, and the voucher series from tran1. The comma appended after the
                ' aggregate fragment separates it from vchcode, so a fragment must start with its
                ' own comma or be empty.
                fld12 = "select dated,vchno,v4,v5,v6,t1,refcode,refno,para1,para2,para3,para4,para5,itemcode ,(select " & ReportFilters(3) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
                fld12 = fld12 & parametergspecial & ","
                fld12 = fld12 & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                fld12 = fld12 & " from("
                fld12 = fld12 & " select   V1.dated,V1.para1,V1.para2,V1.para3,V1.para4,V1.para5, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & parametergcmd & " from vchitemref as V1 "
                fld12 = fld12 & " where "
                fld12 = fld12 & " ( " & Filter & ")"
                fld12 = fld12 & " ) as v  Group BY dated,para1,para2,para3,para4,para5,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

                ' These running balances take the current reference row's quantities and are then
                ' stepped through its adjustment rows to give Pending Qty. Each is reassigned from
                ' a reference row's non-null sum, not summed across references; a null sum leaves
                ' the value from the previous reference row in place.
                Dim TotalMainqty As Double
                Dim Altunitqty As Double
                Dim TotalsubMainqty As Double
                Dim Total_qty, Total_altualqty, Total_subvalqty As Double
                Total_qty = 0
                Total_altualqty = 0
                Total_subvalqty = 0
                TotalMainqty = 0
                Altunitqty = 0
                TotalsubMainqty = 0
                Dim rsdet As New ADODB.Recordset
                ' The reference result is read once, and for each of its rows a second query
                ' fetches the matching adjustment rows, so one pass runs one query per reference
                ' row plus one.
                rsdet = QueryExecutor.RunSqlQueryReturn(fld12, 1)
                RowProgress = 1
                While Not rsdet.EOF
                    ' Nothing in this method clears AppGlobals.reportAbort, and every exit sets it
                    ' to True, so the caller has to reset it before each run or the first row ends
                    ' the report at once. On abort, rows already added stay in the list and the
                    ' footer totals cover only those rows.
                    If AppGlobals.reportAbort Then GoTo Send
                    ' Progress counts only reference rows. With 4 rows the bar reads 25, 50, 75
                    ' and 100; with 3 rows the Double results 33.3, 66.7 and 100 become 33, 67 and
                    ' 100 when stored in the Integer Value property.
                    PrgressBar.Value = RowProgress / rsdet.RecordCount * 100
                    RowProgress += 1
                    RetData1(0) = ""
                    RetData1(1) = ""
                    RetData1(2) = ""
                    RetData1(3) = ""
                    RetData1(4) = ""
                    RetData1(5) = ""
                    RetData1(6) = ""
                    RetData1(7) = ""
                    RetData1(8) = ""
                    RetData1(9) = ""
                    RetData1(10) = ""
                    RetData1(11) = ""
                    RetData1(12) = ""
                    RetData1(13) = ""
                    RetData1(14) = ""
                    RetData1(15) = ""
                    RetData1(16) = ""
                    RetData1(17) = ""
                    RetData1(18) = ""
                    RetData1(19) = ""
                    RetData1(20) = ""
                    RetData1(21) = ""
                    RetData1(22) = ""
                    RetData1(23) = ""
                    RetData1(24) = ""
                    RetData1(25) = ""
                    RetData1(26) = ""
                    RetData1(27) = ""
                    RetData1(28) = ""
                    RetData1(29) = ""
                    RetData1(30) = ""
                    RetData1(31) = ""
                    RetData1(32) = ""
                    RetData1(33) = ""
                    RetData1(34) = ""
                    RetData1(35) = ""
                    RetData1(36) = ""
                    RetData1(37) = ""
                    ' i is always the next column index. Each branch below advances it through the
                    ' cells it fills, and the same i picks the Throw_Total_Footer entry, so a
                    ' quantity's total lands at the index of the column that shows it.
                    i = 0
                    If AppGlobals.Comp_CompanyDateType = YearDateFormat Then
                        RetData1(i) = Veto(rsdet.Fields("dated").Value)
                    Else
                        RetData1(i) = Format(rsdet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    ' Columns 1 to 3 take the reference number, the trimmed voucher number and the
                    ' short name that MasterData.Vchtype2ShortName gives for the voucher type
                    ' code.
                    RetData1(i) = rsdet.Fields("refno").Value
                    i = i + 1
                    RetData1(i) = Trim(rsdet.Fields("vchno").Value)
                    i = i + 1
                    RetData1(i) = MasterData.Vchtype2ShortName(rsdet.Fields("vchtype").Value)
                    i = i + 1
                    ' Parameter cells repeat the header's numberofparameter test on Rs's current
                    ' row, and each stored para code is turned into a display name with
                    ' MasterParameterCode2Name.
                    If Rs.Fields("numberofparameter").Value = 1 Then
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para1").Value)
                        i = i + 1
                    ElseIf Rs.Fields("numberofparameter").Value = 2 Then
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para1").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para2").Value)
                        i = i + 1
                    ElseIf Rs.Fields("numberofparameter").Value = 3 Then
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para1").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para2").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para3").Value)
                        i = i + 1
                    ElseIf Rs.Fields("numberofparameter").Value = 4 Then
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para1").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para2").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para3").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para4").Value)
                        i = i + 1
                    ElseIf Rs.Fields("numberofparameter").Value = 5 Then
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para1").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para2").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para3").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para4").Value)
                        i = i + 1
                        RetData1(i) = MasterData.MasterParameterCode2Name(rsdet.Fields("para5").Value)
                        i = i + 1
                    End If
                    ' A reference row fills each group with the unit name, the summed quantity
                    ' under Ref. Qty., and blanks under Adj. Qty and Pending Qty. A null sum
                    ' writes four blanks instead. With two parameters, for example, the main group
                    ' starts at index 6 and its Ref. Qty. total goes to Throw_Total_Footer(7).
                    If ReportFilters(4) = "All" Then
                        If Not IsDBNull(rsdet.Fields("mqty").Value) Then
                            RetData1(i) = rsdet.Fields("munit").Value
                            i = i + 1
                            ' Seeds the main balance that this reference's adjustment rows will
                            ' reduce in the inner loop.
                            TotalMainqty = rsdet.Fields("mqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("mqty").Value, 2)
                            ' Footer cells are kept as text. A blank entry is first set to 0 so
                            ' CDbl can read it, then the quantity is added and the sum is passed
                            ' back through FormatNum. For example, starting blank, 12.5 and then
                            ' 7.25 leave 12.5 and then 19.75. Because the stored text is parsed
                            ' again with CDbl on the next row, FormatNum's output has to remain
                            ' something CDbl accepts.
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("mqty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                        ' The alternate group uses aqty and aunit the same way and seeds
                        ' Altunitqty. A null aqty writes four blanks and keeps the alternate
                        ' balance from the previous reference row.
                        If Not IsDBNull(rsdet.Fields("aqty").Value) Then
                            RetData1(i) = rsdet.Fields("aunit").Value
                            i = i + 1
                            Altunitqty = rsdet.Fields("aqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("aqty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If

                        ' The sub group does the same with sqty and sunit and seeds
                        ' TotalsubMainqty, and its Ref. Qty. total goes to the column index
                        ' reached after the alternate group.
                        If Not IsDBNull(rsdet.Fields("sqty").Value) Then
                            RetData1(i) = rsdet.Fields("sunit").Value
                            i = i + 1
                            TotalsubMainqty = rsdet.Fields("sqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("sqty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                    ElseIf ReportFilters(4) = "Both" Then
                        ' In Both mode the AltUnit block writes a main group and an alternate
                        ' group, matching the first eight unit columns laid out for Both.
                        ' TotalMainqty and Altunitqty are seeded here just as in All mode.
                        If Sitting.AltUnit = True Then
                            If Not IsDBNull(rsdet.Fields("mqty").Value) Then
                                RetData1(i) = rsdet.Fields("munit").Value
                                i = i + 1
                                TotalMainqty = rsdet.Fields("mqty").Value
                                RetData1(i) = FormatNum(rsdet.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("mqty").Value), 2)
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                            If Not IsDBNull(rsdet.Fields("aqty").Value) Then
                                RetData1(i) = rsdet.Fields("aunit").Value
                                i = i + 1
                                Altunitqty = rsdet.Fields("aqty").Value
                                RetData1(i) = FormatNum(rsdet.Fields("aqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("aqty").Value), 2)
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                        End If

                        ' The SubUnit block writes its own main group from the same mqty and then
                        ' the sub group. With both flags set, TotalMainqty is seeded twice from
                        ' the same value and main Ref. Qty. is added to two separate footer
                        ' columns.
                        If Sitting.SubUnit = True Then
                            If Not IsDBNull(rsdet.Fields("mqty").Value) Then
                                RetData1(i) = rsdet.Fields("munit").Value
                                i = i + 1
                                TotalMainqty = rsdet.Fields("mqty").Value
                                RetData1(i) = FormatNum(rsdet.Fields("mqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("mqty").Value), 2)
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If

                            If Not IsDBNull(rsdet.Fields("sqty").Value) Then
                                RetData1(i) = rsdet.Fields("sunit").Value
                                i = i + 1
                                TotalsubMainqty = rsdet.Fields("sqty").Value
                                RetData1(i) = FormatNum(rsdet.Fields("sqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("sqty").Value), 2)
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                        End If
                    Else
                        ' Main, Alternate and Sub all read the qty and unit aliases, so one block
                        ' serves the three modes. It seeds TotalMainqty whichever unit was chosen,
                        ' and that variable then carries the balance for the single group.
                        If Not IsDBNull(rsdet.Fields("qty").Value) Then
                            RetData1(i) = rsdet.Fields("unit").Value
                            i = i + 1
                            TotalMainqty = rsdet.Fields("qty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("qty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("qty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' The Tag holds vchcode, series and vchtype, each followed by a semicolon; for
                    ' example, values 120, 3 and 7 give 120;3;7;. Adjustment rows use the same
                    ' layout, so every row's Tag splits the same way.
                    Mlist = New ListViewItem(RetData1)
                    Mlist.Tag = rsdet.Fields("vchcode").Value & ";" & rsdet.Fields("series").Value & ";" & rsdet.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Mlist)
                    ' Only the scratch sums are cleared here. The running balances are
                    ' deliberately left holding the reference quantities so the adjustment loop
                    ' can start from them.
                    Total_qty = 0.0
                    Total_altualqty = 0.0
                    Total_subvalqty = 0.0
                    Dim fldnamehead As String
                    ' Fetches the Method=2 rows whose refcode equals this reference row's refcode,
                    ' within the same item and date range. They are grouped on the same
                    ' descriptive columns, parameters included, as the reference query. The
                    ' refcode is spliced in without quotes, straight from the field value.
                    fldnamehead = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode,para1,para2,para3,para4,para5 ,(select " & ReportFilters(3) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
                    fldnamehead = fldnamehead & parameterspecial & ","
                    fldnamehead = fldnamehead & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                    fldnamehead = fldnamehead & " from("
                    fldnamehead = fldnamehead & " select   V2.dated, V2.vchno,V2.v4,V2.t1,V2.para1,V2.para2,V2.para3,V2.para4,V2.para5, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & parametercmd & " from vchitemref as V2 "
                    fldnamehead = fldnamehead & " where "
                    fldnamehead = fldnamehead & " ( " & BarFilter & " and V2.refcode=" & rsdet.Fields("refcode").Value & ")"
                    fldnamehead = fldnamehead & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,para1,para2,para3,para4,para5,itemcode,vchcode,refcode,refno,vchtype,partycode "
                    Dim rsc As New ADODB.Recordset
                    ' A new recordset is opened for every reference row, and each one is read once
                    ' to its end by the loop below.
                    rsc = QueryExecutor.RunSqlQueryReturn(fldnamehead, 1)

                    ' Adjustment rows are added directly under their reference row, in whatever
                    ' order the grouped query returns them. Nothing here sorts the list, so that
                    ' order is what the user sees.
                    While Not rsc.EOF
                        RetData1(0) = ""
                        RetData1(1) = ""
                        RetData1(2) = ""
                        RetData1(3) = ""
                        RetData1(4) = ""
                        RetData1(5) = ""
                        RetData1(6) = ""
                        RetData1(7) = ""
                        RetData1(8) = ""
                        RetData1(9) = ""
                        RetData1(10) = ""
                        RetData1(11) = ""
                        RetData1(12) = ""
                        RetData1(13) = ""
                        RetData1(14) = ""
                        RetData1(15) = ""
                        RetData1(16) = ""
                        RetData1(17) = ""
                        RetData1(18) = ""
                        RetData1(19) = ""
                        RetData1(20) = ""
                        RetData1(21) = ""
                        RetData1(22) = ""
                        RetData1(23) = ""
                        RetData1(24) = ""
                        RetData1(25) = ""
                        RetData1(26) = ""
                        RetData1(27) = ""
                        RetData1(28) = ""
                        RetData1(29) = ""
                        RetData1(30) = ""
                        RetData1(31) = ""
                        RetData1(32) = ""
                        RetData1(33) = ""
                        RetData1(34) = ""
                        RetData1(35) = ""
                        RetData1(36) = ""
                        RetData1(37) = ""
                        ' An adjustment row fills the first four columns from its own record, then
                        ' the parameter cells from the same Rs row the headers came from.
                        i = 0
                        If AppGlobals.Comp_CompanyDateType = YearDateFormat Then
                            RetData1(i) = Veto(rsc.Fields("dated").Value)
                        Else
                            RetData1(i) = Format(rsc.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        i = i + 1
                        RetData1(i) = rsc.Fields("refno").Value
                        i = i + 1
                        RetData1(i) = Trim(rsc.Fields("vchno").Value)
                        i = i + 1
                        RetData1(i) = MasterData.Vchtype2ShortName(rsc.Fields("vchtype").Value)
                        i = i + 1

                        If Rs.Fields("numberofparameter").Value = 1 Then
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para1").Value)
                            i = i + 1
                        ElseIf Rs.Fields("numberofparameter").Value = 2 Then
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para1").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para2").Value)
                            i = i + 1
                        ElseIf Rs.Fields("numberofparameter").Value = 3 Then
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para1").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para2").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para3").Value)
                            i = i + 1
                        ElseIf Rs.Fields("numberofparameter").Value = 4 Then
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para1").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para2").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para3").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para4").Value)
                            i = i + 1
                        ElseIf Rs.Fields("numberofparameter").Value = 5 Then
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para1").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para2").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para3").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para4").Value)
                            i = i + 1
                            RetData1(i) = MasterData.MasterParameterCode2Name(rsc.Fields("para5").Value)
                            i = i + 1
                        End If
                        ' An adjustment row leaves Ref. Qty. blank, shows the sign-flipped
                        ' quantity under Adj. Qty and shows the new balance under Pending Qty, so
                        ' the Ref., Adj. and Pending footers each collect their own kind of value.
                        If ReportFilters(4) = "All" Then
                            If Not IsDBNull(rsc.Fields("mqty").Value) Then
                                RetData1(i) = rsc.Fields("munit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsc.Fields("mqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("mqty").Value) * -1, 2)
                                i = i + 1
                                ' The balance adds the raw, unflipped quantity to the previous
                                ' balance and then takes the absolute value. For example, a
                                ' reference of 100 followed by an adjustment of -30 shows Adj. Qty
                                ' 30 and Pending 70. A further -80 shows Adj. Qty 80 and Pending
                                ' |70 - 80| = 10. Since the sign is dropped at each step, the next
                                ' adjustment starts from the positive value.
                                Total_qty = TotalMainqty + rsc.Fields("mqty").Value
                                TotalMainqty = Total_qty
                                If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                                RetData1(i) = FormatNum(TotalMainqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                ' The Pending footer adds the balance shown on every adjustment
                                ' row, not only the last one. In the example above, one reference
                                ' with two adjustments adds 70 + 10 = 80 to that footer.
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1

                            End If
                            ' The alternate balance follows the same rule against Altunitqty,
                            ' which holds the reference row's aqty or the value left by the
                            ' previous adjustment.
                            If Not IsDBNull(rsc.Fields("aqty").Value) Then
                                RetData1(i) = rsc.Fields("aunit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsc.Fields("aqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("aqty").Value * -1), 2)
                                i = i + 1
                                Total_altualqty = Altunitqty + rsc.Fields("aqty").Value
                                Altunitqty = Total_altualqty
                                If Altunitqty < 0 Then Altunitqty = Altunitqty * -1
                                RetData1(i) = FormatNum(Altunitqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + Altunitqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                            ' The sub balance follows the same rule against TotalsubMainqty, and
                            ' its Adj. and Pending totals go to the last two columns of the sub
                            ' group.
                            If Not IsDBNull(rsc.Fields("sqty").Value) Then
                                RetData1(i) = rsc.Fields("sunit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsc.Fields("sqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("sqty").Value * -1), 2)
                                i = i + 1
                                Total_subvalqty = TotalsubMainqty + rsc.Fields("sqty").Value
                                TotalsubMainqty = Total_subvalqty
                                If TotalsubMainqty < 0 Then TotalsubMainqty = TotalsubMainqty * -1
                                RetData1(i) = FormatNum(TotalsubMainqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalsubMainqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                        ElseIf ReportFilters(4) = "Both" Then
                            ' The AltUnit block fills the main and alternate groups of an
                            ' adjustment row, mirroring the reference row layout for Both mode.
                            ' Each block reads mqty from the same adjustment record.
                            If Sitting.AltUnit = True Then
                                If Not IsDBNull(rsc.Fields("mqty").Value) Then
                                    RetData1(i) = rsc.Fields("munit").Value
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = FormatNum(rsc.Fields("mqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("mqty").Value * -1), 2)
                                    i = i + 1
                                    Total_qty = TotalMainqty + rsc.Fields("mqty").Value
                                    TotalMainqty = Total_qty
                                    If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                                    RetData1(i) = FormatNum(TotalMainqty, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)
                                    i = i + 1
                                Else
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1

                                End If
                                If Not IsDBNull(rsc.Fields("aqty").Value) Then
                                    RetData1(i) = rsc.Fields("aunit").Value
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = FormatNum(rsc.Fields("aqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("aqty").Value * -1), 2)
                                    i = i + 1
                                    Total_altualqty = Altunitqty + rsc.Fields("aqty").Value
                                    Altunitqty = Total_altualqty
                                    If Altunitqty < 0 Then Altunitqty = Altunitqty * -1
                                    RetData1(i) = FormatNum(Altunitqty, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + Altunitqty, 2)
                                    i = i + 1
                                Else
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                End If
                            End If
                            ' The SubUnit block fills its own main group and the sub group. It
                            ' steps TotalMainqty again from the value the AltUnit block may
                            ' already have changed on this row.
                            If Sitting.SubUnit = True Then
                                If Not IsDBNull(rsc.Fields("mqty").Value) Then
                                    RetData1(i) = rsc.Fields("munit").Value
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = FormatNum(rsc.Fields("mqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("mqty").Value * -1), 2)
                                    i = i + 1
                                    Total_qty = TotalMainqty + rsc.Fields("mqty").Value
                                    TotalMainqty = Total_qty
                                    If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                                    RetData1(i) = FormatNum(TotalMainqty, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)
                                    i = i + 1
                                Else
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                End If
                                If Not IsDBNull(rsc.Fields("sqty").Value) Then
                                    RetData1(i) = rsc.Fields("sunit").Value
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = FormatNum(rsc.Fields("sqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("sqty").Value * -1), 2)
                                    i = i + 1
                                    Total_subvalqty = TotalsubMainqty + rsc.Fields("sqty").Value
                                    TotalsubMainqty = Total_subvalqty
                                    If TotalsubMainqty < 0 Then TotalsubMainqty = TotalsubMainqty * -1
                                    RetData1(i) = FormatNum(TotalsubMainqty, 2)
                                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                    Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalsubMainqty, 2)
                                    i = i + 1
                                Else
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                    RetData1(i) = ""
                                    i = i + 1
                                End If
                            End If
                        Else
                            ' One block again serves Main, Alternate and Sub through the qty
                            ' alias, and the single balance lives in TotalMainqty whichever unit
                            ' was chosen.
                            If Not IsDBNull(rsc.Fields("qty").Value) Then
                                RetData1(i) = rsc.Fields("unit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsc.Fields("qty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsc.Fields("qty").Value * -1), 2)
                                i = i + 1
                                Total_qty = TotalMainqty + rsc.Fields("qty").Value
                                TotalMainqty = Total_qty
                                If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                                RetData1(i) = FormatNum(TotalMainqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1

                            End If
                        End If
                        ' This Tag is built from the adjustment record's own vchcode, series and
                        ' vchtype, so each adjustment row identifies its own voucher, not the
                        ' reference voucher.
                        Mlist = New ListViewItem(RetData1)
                        Mlist.Tag = rsc.Fields("vchcode").Value & ";" & rsc.Fields("series").Value & ";" & rsc.Fields("vchtype").Value & ";"
                        MastList.Items.Add(Mlist)
                        rsc.MoveNext()
                    End While
                    ' The next reference row re-seeds the balances from its own sums before its
                    ' adjustments are read.
                    rsdet.MoveNext()
                End While
                ' Moving to the next parameter configuration row repeats everything above, columns
                ' and rows alike, in the same list.
                Rs.MoveNext()
            End While
        Else
            ' Without parameters the layout is the four fixed columns followed directly by the
            ' unit groups. The first unit group therefore starts at index 4, and its Ref. Qty.
            ' total lands in Throw_Total_Footer(5).
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
            If ReportFilters(4) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(4) = "Both" Then
                If Sitting.AltUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If

                If Sitting.SubUnit = True Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If
            ' Runs after this branch's columns are complete, with the same key the parameter
            ' branch uses.
            Call SetListWidth("InternalChallanStatementdet", MastList)

            '---------------Fill Header--------------------------------
            If AppGlobals.Comp_CompanyDateType = YearDateFormat Then
                Lbl_Header2.Text = "Date From : " & Veto(ReportFilters(1)) & " To : " & Veto(ReportFilters(2))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
            ' The filters match the parameter branch exactly. Reference rows need the voucher
            ' number from filter 6 and rectype 44, while adjustment rows are limited only by item,
            ' method and date range until refcode is added per reference.
            If ReportFilters(5) = "Due" Then
                Filter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(6) & "", "'", "''") & "'" & "  and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (44) and V1.duedate>=" & SQLdate(ReportFilters(1), 0, False) & " and V1.duedate<= " & SQLdate(ReportFilters(2), 0, False) & "  "
                BarFilter = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.duedate>=" & SQLdate(ReportFilters(1), 0, False) & " and V2.duedate<=" & SQLdate(ReportFilters(2), 0, False) & "  "
            Else
                Filter = " V1.Method=1 and V1.vchno='" & Replace(ReportFilters(6) & "", "'", "''") & "'" & "  and V1.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.dated>=" & SQLdate(ReportFilters(1), 0, False) & " and V1.dated<= " & SQLdate(ReportFilters(2), 0, False) & "  "
                BarFilter = " V2.Method=2 and V2.itemcode = " & MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.dated>=" & SQLdate(ReportFilters(1), 0, False) & " and V2.dated<=" & SQLdate(ReportFilters(2), 0, False) & "  "
            End If

            '--------------fetch Perticulars------------------------------'
            If ReportFilters(4) = "All" Then
                ' Reference fragments for the plain branch carry the same aliases as the parameter
                ' branch's g pair, so the row code below reads the same mqty, aqty, sqty, qty and
                ' unit fields.
                parameter1cmd = ",V1.MainQty as mqty1,V1.AltQty as aqty1,V1.SubQty as sqty1"
                parameter1special = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(4) = "Both" Then
                If Sitting.AltUnit = True Then
                    parameter1cmd = ",V1.MainQty as mqty1,V1.AltQty as aqty1"
                    parameter1special = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If

                ' As above, sub is appended only after AltUnit has begun the string, and is
                ' rebuilt with main when SubUnit stands alone; neither flag leaves both strings
                ' empty.
                If Sitting.SubUnit = True And Sitting.AltUnit = True Then
                    parameter1cmd = parameter1cmd & ",V1.SubQty as sqty1"
                    parameter1special = parameter1special & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf Sitting.SubUnit = True Then
                    parameter1cmd = ",V1.MainQty as mqty1,V1.SubQty as sqty1"
                    parameter1special = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(4) = "Main" Then
                parameter1cmd = ",V1.MainQty as qty1"
                parameter1special = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(4) = "Alternate" Then
                parameter1cmd = ",V1.AltQty as qty1"
                parameter1special = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(4) = "Sub" Then
                parameter1cmd = ",V1.SubQty as qty1"
                parameter1special = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If

            '----------bar_------------------------------------
            If ReportFilters(4) = "All" Then
                ' The adjustment fragments are identical to the parameter branch's, since the
                ' adjustment query shape is shared apart from the para columns.
                parametercmd = ",V2.MainQty as mqty1,V2.AltQty as aqty1,V2.SubQty as sqty1"
                parameterspecial = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
            ElseIf ReportFilters(4) = "Both" Then
                If Sitting.AltUnit = True Then
                    parametercmd = ",V2.MainQty as mqty1,V2.AltQty as aqty1"
                    parameterspecial = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit"
                End If

                If Sitting.SubUnit = True And Sitting.AltUnit = True Then
                    parametercmd = parametercmd & ",V2.SubQty as sqty1"
                    parameterspecial = parameterspecial & " ,sum(sqty1) as sqty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                ElseIf Sitting.SubUnit = True Then
                    parametercmd = ",V2.MainQty as mqty1,V2.SubQty as sqty1"
                    parameterspecial = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as munit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
            ElseIf ReportFilters(4) = "Main" Then
                parametercmd = ",V2.MainQty as qty1"
                parameterspecial = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(4) = "Alternate" Then
                parametercmd = ",V2.AltQty as qty1"
                parameterspecial = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            ElseIf ReportFilters(4) = "Sub" Then
                parametercmd = ",V2.SubQty as qty1"
                parameterspecial = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
            End If

            ' These locals mirror those of the parameter branch and live only inside this Else
            ' block. The same 41-string buffer is reused and blanked for every row.
            Dim RetData1(40) As String
            Dim Mlist As ListViewItem
            Dim i As Integer
            Dim fld12 As String
            ' This has the same shape as the parameter query but without para1 to para5 in the
            ' select or the GROUP BY. Rows that differ only by parameter therefore merge into one
            ' summed line here, while the parameter branch keeps them apart.
            fld12 = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,(select " & ReportFilters(3) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
            fld12 = fld12 & parameter1special & ","
            fld12 = fld12 & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
            fld12 = fld12 & " from("
            fld12 = fld12 & " select   V1.dated, V1.vchno,V1.v4,V1.t1, V1.v5,V1.v6,V1.refno,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & parameter1cmd & " from vchitemref as V1 "
            fld12 = fld12 & " where "
            fld12 = fld12 & " ( " & Filter & ")"
            fld12 = fld12 & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "

            ' The balances are handled as in the parameter branch. Each one is reassigned from a
            ' reference row's non-null sum and then stepped through that reference's adjustment
            ' rows.
            Dim TotalMainqty As Double
            Dim Altunitqty As Double
            Dim TotalsubMainqty As Double
            Dim Total_qty, Total_altualqty, Total_subvalqty As Double
            Total_qty = 0
            Total_altualqty = 0
            Total_subvalqty = 0
            TotalMainqty = 0
            Altunitqty = 0
            TotalsubMainqty = 0
            Dim rsdet As New ADODB.Recordset
            ' The reference query is opened once. Its rows drive both the list and the
            ' per-reference adjustment queries below.
            rsdet = QueryExecutor.RunSqlQueryReturn(fld12, 1)
            RowProgress = 1
            While Not rsdet.EOF
                ' As in the parameter branch, the abort test runs once per reference row. When it
                ' fires, every adjustment row of the previous reference is already listed.
                If AppGlobals.reportAbort Then GoTo Send
                ' The bar again tracks reference rows only. Adjustment rows add items without
                ' moving it.
                PrgressBar.Value = RowProgress / rsdet.RecordCount * 100
                RowProgress += 1
                RetData1(0) = ""
                RetData1(1) = ""
                RetData1(2) = ""
                RetData1(3) = ""
                RetData1(4) = ""
                RetData1(5) = ""
                RetData1(6) = ""
                RetData1(7) = ""
                RetData1(8) = ""
                RetData1(9) = ""
                RetData1(10) = ""
                RetData1(11) = ""
                RetData1(12) = ""
                RetData1(13) = ""
                RetData1(14) = ""
                RetData1(15) = ""
                RetData1(16) = ""
                RetData1(17) = ""
                RetData1(18) = ""
                RetData1(19) = ""
                RetData1(20) = ""
                RetData1(21) = ""
                RetData1(22) = ""
                RetData1(23) = ""
                RetData1(24) = ""
                RetData1(25) = ""
                RetData1(26) = ""
                RetData1(27) = ""
                RetData1(28) = ""
                RetData1(29) = ""
                RetData1(30) = ""
                RetData1(31) = ""
                RetData1(32) = ""
                RetData1(33) = ""
                RetData1(34) = ""
                RetData1(35) = ""
                RetData1(36) = ""
                RetData1(37) = ""
                ' Column indexes start at 0 for the date. With no parameter cells, the unit groups
                ' begin right after Vch. Type at index 4.
                i = 0
                If AppGlobals.Comp_CompanyDateType = YearDateFormat Then
                    RetData1(i) = Veto(rsdet.Fields("dated").Value)
                Else
                    RetData1(i) = Format(rsdet.Fields("dated").Value, "dd-MM-yyyy")
                End If

                i = i + 1
                RetData1(i) = rsdet.Fields("refno").Value
                i = i + 1
                RetData1(i) = Trim(rsdet.Fields("vchno").Value)
                i = i + 1
                RetData1(i) = MasterData.Vchtype2ShortName(rsdet.Fields("vchtype").Value)
                i = i + 1
                ' The All-mode reference row fills the main, alternate and sub groups in turn.
                ' Each group gets the unit name and Ref. Qty. or four blanks, and seeds its
                ' balance from a non-null sum.
                If ReportFilters(4) = "All" Then
                    If Not IsDBNull(rsdet.Fields("mqty").Value) Then
                        RetData1(i) = rsdet.Fields("munit").Value
                        i = i + 1
                        TotalMainqty = rsdet.Fields("mqty").Value
                        RetData1(i) = FormatNum(rsdet.Fields("mqty").Value, 2)
                        ' A blank footer entry becomes 0 before the add, so the first reference
                        ' row starts that column's total from zero, not from an empty string that
                        ' CDbl could not read.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("mqty").Value), 2)
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    Else
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    End If

                    If Not IsDBNull(rsdet.Fields("aqty").Value) Then
                        RetData1(i) = rsdet.Fields("aunit").Value
                        i = i + 1
                        Altunitqty = rsdet.Fields("aqty").Value
                        RetData1(i) = FormatNum(rsdet.Fields("aqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("aqty").Value), 2)
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    Else
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    End If

                    If Not IsDBNull(rsdet.Fields("sqty").Value) Then
                        RetData1(i) = rsdet.Fields("sunit").Value
                        i = i + 1
                        TotalsubMainqty = rsdet.Fields("sqty").Value
                        RetData1(i) = FormatNum(rsdet.Fields("sqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("sqty").Value), 2)
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    Else
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    End If

                ElseIf ReportFilters(4) = "Both" Then
                    ' The AltUnit block fills the main and alternate groups that the column layout
                    ' added for this flag.
                    If Sitting.AltUnit = True Then
                        If Not IsDBNull(rsdet.Fields("mqty").Value) Then
                            RetData1(i) = rsdet.Fields("munit").Value
                            i = i + 1
                            TotalMainqty = rsdet.Fields("mqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("mqty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If

                        If Not IsDBNull(rsdet.Fields("aqty").Value) Then
                            RetData1(i) = rsdet.Fields("aunit").Value
                            i = i + 1
                            Altunitqty = rsdet.Fields("aqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("aqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("aqty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                    End If

                    ' The SubUnit block writes a second main group from the same mqty and then the
                    ' sub group, matching the second Main Unit column set.
                    If Sitting.SubUnit = True Then
                        If Not IsDBNull(rsdet.Fields("mqty").Value) Then
                            RetData1(i) = rsdet.Fields("munit").Value
                            i = i + 1
                            TotalMainqty = rsdet.Fields("mqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("mqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("mqty").Value), 2)
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If

                        If Not IsDBNull(rsdet.Fields("sqty").Value) Then
                            RetData1(i) = rsdet.Fields("sunit").Value
                            i = i + 1
                            TotalsubMainqty = rsdet.Fields("sqty").Value
                            RetData1(i) = FormatNum(rsdet.Fields("sqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("sqty").Value), 2)

                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                    End If
                Else
                    ' Main, Alternate and Sub share this block through the qty and unit aliases,
                    ' and the balance is seeded into TotalMainqty.
                    If Not IsDBNull(rsdet.Fields("qty").Value) Then
                        RetData1(i) = rsdet.Fields("unit").Value
                        i = i + 1
                        TotalMainqty = rsdet.Fields("qty").Value
                        RetData1(i) = FormatNum(rsdet.Fields("qty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet.Fields("qty").Value), 2)

                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    Else
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                        RetData1(i) = ""
                        i = i + 1
                    End If
                End If
                ' The Tag has the same semicolon-terminated layout as in the parameter branch,
                ' built from the reference record.
                Mlist = New ListViewItem(RetData1)
                Mlist.Tag = rsdet.Fields("vchcode").Value & ";" & rsdet.Fields("series").Value & ";" & rsdet.Fields("vchtype").Value & ";"
                MastList.Items.Add(Mlist)
                Total_qty = 0.0
                Total_altualqty = 0.0
                Total_subvalqty = 0.0
                ' fld12 is overwritten with the adjustment query. The reference recordset was
                ' already opened from the old text, so the reference query is not affected.
                fld12 = "select dated,vchno,v4,v5,v6,t1,refcode,refno,itemcode ,(select " & ReportFilters(3) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname"
                fld12 = fld12 & parameterspecial & ","
                fld12 = fld12 & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                fld12 = fld12 & " from("
                fld12 = fld12 & " select   V2.dated, V2.vchno,V2.v4,V2.t1, V2.v5,V2.v6,V2.refno,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & parametercmd & " from vchitemref as V2 "
                fld12 = fld12 & " where "
                ' Only this reference's refcode links the two levels. Adjustment rows with a
                ' refcode matching no listed reference row never appear.
                fld12 = fld12 & " ( " & BarFilter & " and V2.refcode=" & rsdet.Fields("refcode").Value & ")"
                fld12 = fld12 & " ) as v  Group BY dated,vchno,v4,v5,v6,t1,itemcode,vchcode,refcode,refno,vchtype,partycode "
                Dim rsdet1 As New ADODB.Recordset
                rsdet1 = QueryExecutor.RunSqlQueryReturn(fld12, 1)
                ' Each adjustment row is added right after its reference row or the previous
                ' adjustment, building the indented-by-order listing.
                While Not rsdet1.EOF
                    RetData1(0) = ""
                    RetData1(1) = ""
                    RetData1(2) = ""
                    RetData1(3) = ""
                    RetData1(4) = ""
                    RetData1(5) = ""
                    RetData1(6) = ""
                    RetData1(7) = ""
                    RetData1(8) = ""
                    RetData1(9) = ""
                    RetData1(10) = ""
                    RetData1(11) = ""
                    RetData1(12) = ""
                    RetData1(13) = ""
                    RetData1(14) = ""
                    RetData1(15) = ""
                    RetData1(16) = ""
                    RetData1(17) = ""
                    RetData1(18) = ""
                    RetData1(19) = ""
                    RetData1(20) = ""
                    RetData1(21) = ""
                    RetData1(22) = ""
                    RetData1(23) = ""
                    RetData1(24) = ""
                    RetData1(25) = ""
                    RetData1(26) = ""
                    RetData1(27) = ""
                    RetData1(28) = ""
                    RetData1(29) = ""
                    RetData1(30) = ""
                    RetData1(31) = ""
                    RetData1(32) = ""
                    RetData1(33) = ""
                    RetData1(34) = ""
                    RetData1(35) = ""
                    RetData1(36) = ""
                    RetData1(37) = ""

                    ' The adjustment row's date, reference number, voucher number and voucher type
                    ' come from its own record, not from the reference row.
                    i = 0
                    If AppGlobals.Comp_CompanyDateType = YearDateFormat Then
                        RetData1(i) = Veto(rsdet1.Fields("dated").Value)
                    Else
                        RetData1(i) = Format(rsdet1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    i = i + 1
                    RetData1(i) = rsdet1.Fields("refno").Value
                    i = i + 1
                    RetData1(i) = Trim(rsdet1.Fields("vchno").Value)
                    i = i + 1
                    RetData1(i) = MasterData.Vchtype2ShortName(rsdet1.Fields("vchtype").Value)
                    i = i + 1

                    ' All mode fills three groups per adjustment row. Each group has a blank Ref.
                    ' Qty., the flipped quantity under Adj. Qty and the absolute running balance
                    ' under Pending Qty.
                    If ReportFilters(4) = "All" Then
                        If Not IsDBNull(rsdet1.Fields("mqty").Value) Then
                            RetData1(i) = rsdet1.Fields("munit").Value
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = FormatNum(rsdet1.Fields("mqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("mqty").Value * -1), 2)
                            i = i + 1
                            ' The new balance is the absolute value of the old balance plus the
                            ' raw adjustment. For example, a balance of 50 with an adjustment of
                            ' 20 gives 70 and Adj. Qty shows -20. With an adjustment of -60 it
                            ' gives |50 - 60| = 10 and Adj. Qty shows 60.
                            Total_qty = TotalMainqty + rsdet1.Fields("mqty").Value
                            TotalMainqty = Total_qty
                            If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                            RetData1(i) = FormatNum(TotalMainqty, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            ' The Pending footer adds every shown balance, so it grows with each
                            ' adjustment row rather than holding only the final balance of each
                            ' reference.
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)

                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If

                        If Not IsDBNull(rsdet1.Fields("aqty").Value) Then
                            RetData1(i) = rsdet1.Fields("aunit").Value
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = FormatNum(rsdet1.Fields("aqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("aqty").Value * -1), 2)
                            i = i + 1
                            ' The alternate balance uses Altunitqty with the same absolute-value
                            ' step, and its results go to the alternate group's Adj. and Pending
                            ' columns.
                            Total_altualqty = Altunitqty + rsdet1.Fields("aqty").Value
                            Altunitqty = Total_altualqty
                            If Altunitqty < 0 Then Altunitqty = Altunitqty * -1
                            RetData1(i) = FormatNum(Altunitqty, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + Altunitqty, 2)
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If

                        If Not IsDBNull(rsdet1.Fields("sqty").Value) Then
                            RetData1(i) = rsdet1.Fields("sunit").Value
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = FormatNum(rsdet1.Fields("sqty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("sqty").Value * -1), 2)
                            i = i + 1
                            Total_subvalqty = TotalsubMainqty + rsdet1.Fields("sqty").Value
                            TotalsubMainqty = Total_subvalqty
                            If TotalsubMainqty < 0 Then TotalsubMainqty = TotalsubMainqty * -1
                            RetData1(i) = FormatNum(TotalsubMainqty, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalsubMainqty, 2)
                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                    ElseIf ReportFilters(4) = "Both" Then
                        ' In Both mode the AltUnit block fills the main and alternate groups of
                        ' the adjustment row, each with a blank Ref. Qty. followed by the Adj. and
                        ' Pending cells.
                        If Sitting.AltUnit = True Then
                            If Not IsDBNull(rsdet1.Fields("mqty").Value) Then
                                RetData1(i) = rsdet1.Fields("munit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsdet1.Fields("mqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("mqty").Value * -1), 2)

                                i = i + 1
                                Total_qty = TotalMainqty + rsdet1.Fields("mqty").Value
                                TotalMainqty = Total_qty
                                If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                                RetData1(i) = FormatNum(TotalMainqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If

                            If Not IsDBNull(rsdet1.Fields("aqty").Value) Then
                                RetData1(i) = rsdet1.Fields("aunit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsdet1.Fields("aqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("aqty").Value * -1), 2)

                                i = i + 1
                                Total_altualqty = Altunitqty + rsdet1.Fields("aqty").Value
                                Altunitqty = Total_altualqty
                                If Altunitqty < 0 Then Altunitqty = Altunitqty * -1
                                RetData1(i) = FormatNum(Altunitqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + Altunitqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                        End If

                        ' The SubUnit block fills a second main group and the sub group. It steps
                        ' TotalMainqty from whatever value the AltUnit block left on this row.
                        If Sitting.SubUnit = True Then
                            If Not IsDBNull(rsdet1.Fields("mqty").Value) Then
                                RetData1(i) = rsdet1.Fields("munit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsdet1.Fields("mqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("mqty").Value * -1), 2)

                                i = i + 1
                                Total_qty = TotalMainqty + rsdet1.Fields("mqty").Value
                                TotalMainqty = Total_qty
                                If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                                RetData1(i) = FormatNum(TotalMainqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If

                            If Not IsDBNull(rsdet1.Fields("sqty").Value) Then
                                RetData1(i) = rsdet1.Fields("sunit").Value
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = FormatNum(rsdet1.Fields("sqty").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("sqty").Value * -1), 2)

                                i = i + 1
                                Total_subvalqty = TotalsubMainqty + rsdet1.Fields("sqty").Value
                                TotalsubMainqty = Total_subvalqty
                                If TotalsubMainqty < 0 Then TotalsubMainqty = TotalsubMainqty * -1
                                RetData1(i) = FormatNum(TotalsubMainqty, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                                Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalsubMainqty, 2)
                                i = i + 1
                            Else
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                                RetData1(i) = ""
                                i = i + 1
                            End If
                        End If
                    Else
                        ' Single-unit modes keep one balance in TotalMainqty, read through the qty
                        ' alias, for Main, Alternate and Sub alike.
                        If Not IsDBNull(rsdet1.Fields("qty").Value) Then
                            RetData1(i) = rsdet1.Fields("unit").Value
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = FormatNum(rsdet1.Fields("qty").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + CDbl(rsdet1.Fields("qty").Value * -1), 2)

                            i = i + 1
                            Total_qty = TotalMainqty + rsdet1.Fields("qty").Value
                            TotalMainqty = Total_qty
                            If TotalMainqty < 0 Then TotalMainqty = TotalMainqty * -1
                            RetData1(i) = FormatNum(TotalMainqty, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                            Throw_Total_Footer(i) = FormatNum(CDbl(Throw_Total_Footer(i)) + TotalMainqty, 2)

                            i = i + 1
                        Else
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                            RetData1(i) = ""
                            i = i + 1
                        End If
                    End If
                    ' The Tag points at the adjustment voucher itself, using the same semicolon
                    ' layout as the reference rows.
                    Mlist = New ListViewItem(RetData1)
                    Mlist.Tag = rsdet1.Fields("vchcode").Value & ";" & rsdet1.Fields("series").Value & ";" & rsdet1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Mlist)

                    rsdet1.MoveNext()
                End While
                rsdet.MoveNext()
            End While
        End If
' Both branches end here whether their loops finish or an abort jumps out mid-way. The list is
' switched to Details with grid lines and whole-row selection, which the column headers and
' subitems need in order to show.
Send:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The shared flags are set exactly as in the early exit at the top, so the caller sees the
        ' same flag state whether the report was built, aborted part-way or skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Gives the message loop a turn so the hidden progress bar and the new list display
        ' settings are painted before control returns.
        Application.DoEvents()
    End Sub

End Class
